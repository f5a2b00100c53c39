Imports Packager.CPPReader
Imports Xunit

''' <summary>
''' Parses config text held in memory and checks the class tree, property values, arrays and defines
''' that CPPParser builds.
''' </summary>
Public Class CPPParserTests
    ''' <summary>
    ''' The text goes into m_BytesIN as ASCII, so character offsets equal byte offsets. Parse must
    ''' report success, and the root class node is returned.
    ''' </summary>
    Private Shared Function ParseText(ByVal text As String) As ClassNode
        Dim oParser As New CPPParser
        oParser.m_BytesIN = System.Text.Encoding.ASCII.GetBytes(text)
        Assert.True(oParser.Parse())
        Return oParser.m_Root
    End Function

    <Fact>
    Public Sub NestedClasses_WithAndWithoutBase()
        ' Mixes CRLF and LF line ends and base clauses with and without spaces around the colon.
        Dim sText As String = "class Base {" & vbCrLf & "};" & vbCrLf & _
            "class CfgX {" & vbLf & " class Inner {};" & vbLf & " class Child : Base {};" & vbLf & " class Sub:Inner{};" & vbLf & "};" & vbLf
        Dim oRoot As ClassNode = ParseText(sText)

        ' AllNames lists classes in declaration order.
        Assert.Equal(New String() {"Base", "CfgX"}, oRoot.Nodes.AllNames())
        Dim oCfg As ClassNode = oRoot.Nodes("CfgX")
        Assert.Equal(New String() {"Inner", "Child", "Sub"}, oCfg.Nodes.AllNames())
        Assert.False(oCfg.Nodes("Inner").IsDerived)
        ' A base named at the outer level resolves to that same node object, not a copy.
        Assert.Same(oRoot.Nodes("Base"), oCfg.Nodes("Child").BaseClassNode)
        ' A base can also resolve to a sibling declared earlier in the same class.
        Assert.Same(oCfg.Nodes("Inner"), oCfg.Nodes("Sub").BaseClassNode)
        Assert.Same(oCfg, oCfg.Nodes("Sub").ParentNode)
        ' AddNew sets the new node's parent to the collection's owner.
        Assert.Same(oCfg, oCfg.Nodes.AddNew("Added").ParentNode)

        Dim r As CLASSRANGE = oCfg.ClassRange
        ' cpFirst is the offset of the class name, cpBody that of its opening brace, and cpLast
        ' that of the final closing brace.
        Assert.Equal(sText.IndexOf("CfgX"), r.cpFirst)
        Assert.Equal(sText.IndexOf("{", r.cpFirst), r.cpBody)
        Assert.Equal(sText.LastIndexOf("}"), r.cpLast)
    End Sub

    <Fact>
    Public Sub Properties_AreTypedByValue()
        ' The semicolon inside the quoted string must not end the property.
        Dim oNode As ClassNode = ParseText("class A {" & vbLf & " s = ""hello world;"";" & vbLf & " i = 42;" & vbLf & " f=1.5;" & vbLf & "};").Nodes("A")

        Assert.Equal(New String() {"s", "i", "f"}, oNode.Items.AllNames())
        ' Items is indexed from 1: Items(1) is s, Items(2) is i and Items(3) is f.
        Assert.Equal(CLASS_ITEM_TYPES.PROPERTY, oNode.Items(1).Type)
        Assert.Equal(ITEM_SUBTYPES.STRING, oNode.Items(1).Value.Type)
        Assert.Equal("hello world;", oNode.Items(1).Value.Value)
        Assert.Equal(ITEM_SUBTYPES.SIGNED_INT, oNode.Items(2).Value.Type)
        Assert.Equal(42, oNode.Items(2).Value.Value)
        Assert.Equal(ITEM_SUBTYPES.SINGLE, oNode.Items(3).Value.Type)
        Assert.Equal(1.5F, oNode.Items(3).Value.Value)
    End Sub

    <Fact>
    Public Sub NegativeNumbers_AreValues()
        ' A leading minus is read as part of the number, giving -1 as an integer and -0.25 as a
        ' Single.
        Dim oNode As ClassNode = ParseText("class A { idc = -1; offset = -0.25; };").Nodes("A")

        Assert.Equal(ITEM_SUBTYPES.SIGNED_INT, oNode.Items(1).Value.Type)
        Assert.Equal(-1, oNode.Items(1).Value.Value)
        Assert.Equal(ITEM_SUBTYPES.SINGLE, oNode.Items(2).Value.Type)
        Assert.Equal(-0.25F, oNode.Items(2).Value.Value)
    End Sub

    <Fact>
    Public Sub Arrays_AndNestedArrays_AreArrayElements()
        Dim oNode As ClassNode = ParseText("class A { list[] = {1, ""two"", {3,4.5}}; none[] = {}; };").Nodes("A")

        Dim oList As CLASSITEM = oNode.Items.GetItemByName("list")
        Assert.Equal(CLASS_ITEM_TYPES.ARRAY, oList.Type)
        Assert.Equal(3, oList.Elements.Length)
        Assert.Equal(1, oList.Elements(0).Value)
        Assert.Equal("two", oList.Elements(1).Value)
        Assert.Equal(ITEM_SUBTYPES.ARRAY, oList.Elements(2).Type)
        ' A nested array's Value is an Object array of ARRAYELEMENT, one per element.
        Dim oNested() As Object = DirectCast(oList.Elements(2).Value, Object())
        Assert.Equal(3, DirectCast(oNested(0), ARRAYELEMENT).Value)
        Assert.Equal(4.5F, DirectCast(oNested(1), ARRAYELEMENT).Value)
        ' An empty brace pair gives a zero-length element array.
        Assert.Empty(oNode.Items.GetItemByName("none").Elements)
    End Sub

    <Fact>
    Public Sub Defines_AreConstantsThatValuesName()
        ' ALIAS names MAXN, which names 7, so defines resolve through another define.
        Dim oNode As ClassNode = ParseText("#define MAXN 7" & vbLf & "#define ALIAS MAXN" & vbLf & _
            "class A { n = ALIAS; m[] = {MAXN, UNKNOWN}; };" & vbLf).Nodes("A")

        Assert.Equal(ITEM_SUBTYPES.SIGNED_INT, oNode.Items(1).Value.Type)
        Assert.Equal(7, oNode.Items(1).Value.Value)
        Assert.Equal(7, oNode.Items(2).Elements(0).Value)
        ' An undefined name gives an element with type NOT_SET.
        Assert.Equal(ITEM_SUBTYPES.NOT_SET, oNode.Items(2).Elements(1).Type)
    End Sub

    <Fact>
    Public Sub ForbiddenCharInName_DropsThatDeclaration()
        ' B@D, x^ and 1C are rejected. Item0 and count2 show that digits are allowed after the
        ' first character.
        Dim oRoot As ClassNode = ParseText("#define B@D 1" & vbLf & "class A { x^ = 1; y = B@D; };" & vbLf & _
            "class Item0 { count2 = 3; };" & vbLf & "class 1C { z = 4; };" & vbLf)

        Assert.Equal(New String() {"A", "Item0"}, oRoot.Nodes.AllNames())
        ' Rejected names drop only their own declaration; y survives, but its value cannot resolve
        ' since B@D was never defined.
        Assert.Equal(New String() {"y"}, oRoot.Nodes("A").Items.AllNames())
        Assert.Equal(ITEM_SUBTYPES.NOT_SET, oRoot.Nodes("A").Items(1).Value.Type)
        Assert.Equal(New String() {"count2"}, oRoot.Nodes("Item0").Items.AllNames())
    End Sub

    <Fact>
    Public Sub UnclosedBodyOrEmptyInput_GivesNoClass()
        ' A class whose body never closes, or one left open by an unterminated string, gives no
        ' class at all.
        Assert.Equal(0, ParseText("class A { x = 1; class B { };" & vbLf).Nodes.Count)
        Assert.Equal(0, ParseText("class A { s = ""open; };" & vbLf).Nodes.Count)

        ' Both null and empty input leave m_Root as Nothing; Parse's return value is not checked
        ' here.
        For Each bInput As Byte() In New Byte()() {Nothing, New Byte() {}}
            Dim oParser As New CPPParser
            oParser.m_BytesIN = bInput
            oParser.Parse()
            Assert.Null(oParser.m_Root)
        Next
    End Sub
End Class
