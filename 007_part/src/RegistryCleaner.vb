Imports System
Imports System.ComponentModel
Imports System.Collections
Imports System.Configuration.Install
Imports Microsoft.Win32

''' <summary>
''' Marks this class so the setup's custom actions run its Install, Commit, Rollback and Uninstall.
''' </summary>
<System.ComponentModel.RunInstallerAttribute(True)> _
Public Class RegistryCleaner
    Inherits System.Configuration.Install.Installer

    Private components As System.ComponentModel.IContainer

    Private Const OFPMDE_INSTALL_FLAG_KEY As String = "SOFTWARE\OFPMDE_Install"
    Private Const OFPMDE_EXE As String = "OFPMDE.exe"
    Private Const PBOMNG_EXE As String = "PBOManager.exe"
    Private Const OFPMDE_PROGID As String = "OfpMde.3.File"
    Private Const PBOMNG_PROGID As String = "PboMng.File"

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#Region " Component Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Public Overrides Sub Install(ByVal stateSaver As IDictionary)
        MyBase.Install(stateSaver)

        CreateInstallFlagKey()
    End Sub

    Public Overrides Sub Commit(ByVal savedState As IDictionary)
        MyBase.Commit(savedState)

        DeleteInstallFlagKey()
    End Sub

    Public Overrides Sub Rollback(ByVal savedState As IDictionary)
        MyBase.Rollback(savedState)

        DeleteInstallFlagKey()
    End Sub


    Public Overrides Sub Uninstall(ByVal savedState As IDictionary)
        MyBase.Uninstall(savedState)

        ' The flag key only exists between Install and Commit or Rollback, so an Uninstall that
        ' sees it runs inside a new install of this tool and keeps settings and registrations.
        If IsUpdating() Then
            Exit Sub
        End If

        Dim hkcu As RegistryKey = Registry.CurrentUser
        Dim software As RegistryKey = hkcu.OpenSubKey("Software", True)
        hkcu.Close()
        If Not (software Is Nothing) Then
            ' Delete our own key and everything beneath it
            Dim ourkey As RegistryKey = software.OpenSubKey("OFPMDE")
            If Not (ourkey Is Nothing) Then
                ourkey.Close()
                software.DeleteSubKeyTree("OFPMDE")
            End If
            software.Close()
        End If

        Dim hkcr As RegistryKey = Registry.ClassesRoot

        Dim applications As RegistryKey
        Dim subkey As RegistryKey
        applications = hkcr.OpenSubKey("Applications", True)
        If Not (applications Is Nothing) Then
            subkey = applications.OpenSubKey(OFPMDE_EXE)
            If Not (subkey Is Nothing) Then
                subkey.Close()
                applications.DeleteSubKeyTree(OFPMDE_EXE)
            End If
            applications.Close()
        End If
        ' The ProgID key holds our file-type registration; it is removed with all its subkeys.
        subkey = hkcr.OpenSubKey(OFPMDE_PROGID)
        If Not (subkey Is Nothing) Then
            subkey.Close()
            hkcr.DeleteSubKeyTree(OFPMDE_PROGID)
        End If

        ' Reopened because the Applications handle was closed after removing OFPMDE.exe.
        applications = hkcr.OpenSubKey("Applications", True)
        If Not (applications Is Nothing) Then
            subkey = applications.OpenSubKey(PBOMNG_EXE)
            If Not (subkey Is Nothing) Then
                subkey.Close()
                applications.DeleteSubKeyTree(PBOMNG_EXE)
            End If
            applications.Close()
        End If
        subkey = hkcr.OpenSubKey(PBOMNG_PROGID)
        If Not (subkey Is Nothing) Then
            subkey.Close()
            hkcr.DeleteSubKeyTree(PBOMNG_PROGID)
        End If
        hkcr.Close()

        ClearFileAssociations()
    End Sub

    ' ---------------------------------------------------------------------------
    ' Create an empty key to be able to spot update installs.
    ' ---------------------------------------------------------------------------
    Private Sub CreateInstallFlagKey()
        Dim hklm As RegistryKey = Registry.LocalMachine
        ' CreateSubKey also opens an existing key, so a leftover flag does not make Install fail.
        Dim newkey As RegistryKey = hklm.CreateSubKey(OFPMDE_INSTALL_FLAG_KEY)
        hklm.Close()
        newkey.Close()
    End Sub

    ' ---------------------------------------------------------------------------
    ' Deletes the empty update spotting key again.
    ' ---------------------------------------------------------------------------
    Private Sub DeleteInstallFlagKey()
        Dim hklm As RegistryKey = Registry.LocalMachine
        ' Passing False avoids an exception when the key is already gone, so Commit and Rollback
        ' can both call this.
        hklm.DeleteSubKey(OFPMDE_INSTALL_FLAG_KEY, False)
        hklm.Close()
    End Sub

    ' ---------------------------------------------------------------------------
    ' To uninstall or not to uninstall; that is the question.
    ' ---------------------------------------------------------------------------
    Private Function IsUpdating() As Boolean
        Dim result As Boolean = False

        Dim hklm As RegistryKey = Registry.LocalMachine
        ' Opened read-only; only the key's existence matters.
        Dim updatekey As RegistryKey = hklm.OpenSubKey(OFPMDE_INSTALL_FLAG_KEY, False)
        hklm.Close()

        If Not (updatekey Is Nothing) Then
            result = True
            updatekey.Close()
        End If

        Return result
    End Function

    ' ---------------------------------------------------------------------------
    ' Deletes OFPM/DE as an Open With option completely.
    ' ---------------------------------------------------------------------------
    Private Sub ClearFileAssociations()
        Dim valuenames() As String
        Dim uninstexe As String

        Dim extensions() As String = { _
            ".sqs", _
            ".sqf", _
            ".sqm", _
            ".ext", _
            ".csv", _
            ".cpp", _
            ".pbo" _
        }

        Dim hkcr As RegistryKey = Registry.ClassesRoot
        Dim hkcu As RegistryKey = Registry.CurrentUser

        For Each fileext As String In extensions
            Dim index As Integer
            Dim progid As String
            ' Handle special cases
            If fileext.CompareTo(extensions(6)) = 0 Then
                ' .pbo files belong to PBOManager, so its executable and ProgID are removed
                ' instead.
                uninstexe = PBOMNG_EXE
                progid = PBOMNG_PROGID
            Else
                uninstexe = OFPMDE_EXE
                progid = OFPMDE_PROGID
            End If

            Dim extkey As RegistryKey = hkcr.OpenSubKey(fileext, True)
            ' Only extensions whose default value still names our ProgID are changed; an extension
            ' another program has taken over is left as it is.
            If Not (extkey Is Nothing) AndAlso _
               CStr(extkey.GetValue("", String.Empty)).CompareTo(progid) = 0 Then
                ' Remove associative information for the extension
                Dim openwithlist As RegistryKey = extkey.OpenSubKey("OpenWithList", True)
                If Not (openwithlist Is Nothing) Then
                    Dim test As RegistryKey = openwithlist.OpenSubKey(uninstexe)
                    If Not (test Is Nothing) Then
                        ' Remove our UninstExe subkey and maintain consistency
                        test.Close()
                        openwithlist.DeleteSubKey(uninstexe, False)
                        ' An OpenWithList left empty after removing our entry is deleted as well.
                        If openwithlist.SubKeyCount = 0 Then
                            openwithlist.Close()
                            extkey.DeleteSubKey("OpenWithList", False)
                        Else
                            ' Makes the first remaining OpenWithList entry that has an
                            ' Applications key the new default and deletes entries without one.
                            ' Example: with "A.exe" (unregistered) first and "B.exe" (registered)
                            ' next, A is removed and the default becomes "B.exe".
                            While openwithlist.SubKeyCount > 0
                                test = hkcr.OpenSubKey("Applications\" + _
                                                       openwithlist.GetSubKeyNames()(0))

                                If Not (test Is Nothing) Then
                                    test.Close()
                                    extkey.SetValue("", openwithlist.GetSubKeyNames()(0))
                                    Exit While
                                End If
                                openwithlist.DeleteSubKey(openwithlist.GetSubKeyNames()(0))
                            End While
                            If openwithlist.SubKeyCount = 0 Then
                                openwithlist.Close()
                                extkey.DeleteSubKey("OpenWithList", False)
                            End If
                            openwithlist.Close()
                        End If
                    End If
                    openwithlist.Close()
                End If

                Dim openwithprogids As RegistryKey = extkey.OpenSubKey("OpenWithProgids", True)
                If Not (openwithprogids Is Nothing) Then
                    If Not (openwithprogids Is Nothing) Then
                        Dim test As RegistryKey = openwithprogids.OpenSubKey(progid)

                        If Not (test Is Nothing) Then
                            test.Close()
                            openwithprogids.DeleteSubKey(progid, False)
                            If openwithprogids.SubKeyCount = 0 Then
                                openwithprogids.Close()
                                extkey.DeleteSubKey("OpenWithProgids", False)
                            Else
                                ' Same repair as for OpenWithList, but a remaining entry counts
                                ' only if a ProgID of that name exists at the root of HKCR.
                                While openwithprogids.SubKeyCount > 0
                                    test = hkcr.OpenSubKey(openwithprogids.GetSubKeyNames()(0))

                                    If Not (test Is Nothing) Then
                                        test.Close()
                                        extkey.SetValue("", openwithprogids.GetSubKeyNames()(0))
                                        Exit While
                                    End If
                                    openwithprogids.DeleteSubKey(openwithprogids.GetSubKeyNames()(0))
                                End While
                                If openwithprogids.SubKeyCount = 0 Then
                                    openwithprogids.Close()
                                    extkey.DeleteSubKey("OpenWithProgids", False)
                                End If
                                openwithprogids.Close()
                            End If
                        End If
                    End If

                    openwithprogids.Close()
                End If

                ' Just some old-fashioned optimization... :)
                If extkey.SubKeyCount() = 0 Then
                    extkey.Close()
                    hkcr.DeleteSubKey(fileext, False)
                Else
                    extkey.Close()
                End If
            ElseIf Not (extkey Is Nothing) Then
                extkey.Close()
            End If

            ' Explorer's per-user Open With list is cleaned for every extension, even when the
            ' HKCR entry no longer pointed to us.
            Dim userassocs As RegistryKey = hkcu.OpenSubKey( _
                "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" + fileext + "\OpenWithList", _
                True)
            If Not (userassocs Is Nothing) Then
                valuenames = userassocs.GetValueNames()

                For index = 0 To valuenames.GetUpperBound(0)
                    ' Values hold executable names and are matched without regard to case.
                    If String.Compare( _
                        CStr(userassocs.GetValue(valuenames(index), String.Empty)), _
                        uninstexe, _
                        True) _
                        = 0 Then

                        ' Delete the existence of our exe
                        userassocs.DeleteValue(valuenames(index), False)
                        ' Clean up the MRUList order info
                        Dim mrulist As String = CStr(userassocs.GetValue( _
                            "MRUList", _
                            Nothing))
                        If Not (mrulist Is Nothing) Then
                            ' MRUList lists the value names in order of use, so removing our name
                            ' drops it from the order. Example: MRUList "cab" with our entry under
                            ' "a" becomes "cb".
                            mrulist = mrulist.Replace(valuenames(index), _
                                String.Empty)
                            userassocs.SetValue("MRUList", mrulist)
                            ' Stops after the first match, and only when an MRUList exists;
                            ' without one the search goes on to later values.
                            Exit For
                        End If
                    End If
                Next
                userassocs.Close()
            End If
        Next

        hkcr.Close()
        hkcu.Close()
    End Sub

End Class
