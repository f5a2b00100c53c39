''' <summary>
''' Holds every user-visible text as a two-element String array, with index 0 in English and index 1
''' in Czech, so callers pick a language by indexing with gnLang. Field initializers fill the arrays
''' once, in declaration order. Entries that embed THIS_APP(gnLang) read gnLang at that moment, and
''' Main sets gnLang before it first uses this module. Entries containing {0} or {1} are format
''' templates that need that many arguments.
''' </summary>
Public Module modStrings
  ''' <summary>
  ''' This is the default MsgBox title in modMain. Later initializers also read it, so it must stay
  ''' declared above them, or they would index an array that is still Nothing.
  ''' </summary>
  Public THIS_APP()                As String = {"Debug Console Manager","Manager nástroje Debug Console"}     ' Název aplikace
  Public LBL_CHOOSE_MISS()         As String = {"Choose the mission folder which you want to install the Debug Console into.", _
                                                     "Zvolte adresář mise, do které chcete Debug consoli nainstalovat."}
  ''' <summary>
  ''' The ampersand marks the mnemonic letter of a Windows Forms caption, so Alt+C triggers this in
  ''' English and Alt+K in Czech.
  ''' </summary>
  Public BTN_CHECK()               As String = {"&Check mission","Z&kontrolovat misi"}                   ' Text tl. Check
  Public BTN_INSTALL()             As String = {"&Install","Na&instalovat"}                                         ' Install
  Public BTN_UNINSTALL()           As String = {"&Uninstall","&Odinstalovat"}                               ' Uninstall
  Public BTN_CLOSE()               As String = {"E&xit","&Konec"}
  Public LBL_STATE()               As String = {"State","Stav"}
  ''' <summary>
  ''' The English entry embeds THIS_APP(gnLang), so its application name follows the detected
  ''' language. With gnLang = 1 it ends "Manager nástroje Debug Console must be terminated."
  ''' </summary>
  Public ERR_DC_FILES_CHECK()      As String = {"Some Debug Console file is missing." & Environment.NewLine & _
                        modStrings.THIS_APP(gnLang) & " must be terminated.","Některý ze souborů scriptů Debug Console chybí." _
                        & Environment.NewLine & "Nelze pokračovat."}

' Chyby
' SUCCESS
  Public ERR_MSG_FILE_COMPARE_NOT_EXISTS() As String = {"File [ {0} ] is not installed.","Soubor [ {0} ] není nainstalován."}
  ''' <summary>
  ''' Each SUCCESS and FAILURE template needs one argument for {0}. Formatting one with no argument
  ''' makes String.Format raise FormatException.
  ''' </summary>
  Public ERR_MSG_FILE_COMPARE_MATCH() As String = {"File [ {0} ] installed properly.","Soubor [ {0} ] je nainstalován správně."}
' FAILURE
  Public ERR_MSG_FILE_COMPARE_LENGTH_DIFFERS() As String = {"Length of a code in a file [ {0} ] doesn't match the original length.", _
                        "Délka kódu scriptu souboru [ {0} ] nesouhlasí s originálem."}
  Public ERR_MSG_FILE_COMPARE_CONTENT_DIFFERS() As String = {"Script code in a file [ {0} ] differs from the original.","Kód scriptu souboru [ {0} ] se liší od originálu."}
  Public ERR_MSG_FILE_COMPARE_SOURCE_INVALID() As String = {"Source file [ {0} ] is invalid.","Zdrojový soubor [ {0} ] je poškozen."}
  ''' <summary>
  ''' This entry has no placeholder because the file name is written into the text itself.
  ''' </summary>
  Public ERR_MSG_FILE_COMPARE_STRTBL_HEADER_ERROR() As String = {"stringtable.csv file header is corrupted.","Hlavička souboru stringtable.csv je poškozena."}


' Zobrazovací rámečky
  Public TTT_BTN_CHECK() As String = {"Check for an installed Debug Console in the chosen mission", _
                                       "Zkontrolovat, zda-li již není ve zvolené misi Debug Console nainstalována"}
  Public TTT_BTN_INSTALL() As String = {"Install the Debug Console into the chosen mission", _
                                        "Nainstalovat Debug Consoli do zvolené mise"}
  Public TTT_BTN_UNINSTALL() As String = {"Uninstall the Debug Console from the chosen mission", _
                                          "Odinstalovat Debug Consoli ze zvolené mise"}
  ''' <summary>
  ''' Both entries append THIS_APP(gnLang) once, at initialization. With gnLang = 0 the Czech
  ''' tooltip therefore reads "Ukončit Debug Console Manager".
  ''' </summary>
  Public TTT_BTN_CLOSE()                    As String = {"Close " & modStrings.THIS_APP(gnLang), _
                                                           "Ukončit " & modStrings.THIS_APP(gnLang)}
  Public TTT_LB_STATE() As String = {"Displays results of actions being executed", _
                                        "Zobrazuje výsledky akcí, které jsou právě prováděny"}

'   Zobrazování stavů (LB_STATE)
  Public ST_CHECKING()                      As String = {"Checking mission [ {0} ] ...", _
                                                           "Kontroluji misi [ {0} ] ..."}      ' kontrola mise
  ''' <summary>
  ''' Like ST_CHECKING and ST_DC_INSTALLING, this takes a single {0} argument shown inside the
  ''' brackets.
  ''' </summary>
  Public ST_UNINSTALLING()                  As String = {"Uninstalling Debug Console from mission [ {0} ] ...", _
                                                           "Odinstalovávám Debug Consoli z mise [ {0} ] ..."}
  Public ST_CHECK_OK()                      As String = {"Mission in a directory [ {0} ] check succeeded.", _
                                                           "Kontrola mise v adresáři [ {0} ] byla úspěšná."}        ' Kontrola uspěla pro misi v adresáři [ {0} ]
  ''' <summary>
  ''' These outcome texts carry no placeholders, so they can be displayed without formatting.
  ''' </summary>
  Public ST_DC_INSTALLED_OK()               As String = {"Debug Console is installed properly.", _
                                                           "Debug Console je nainstalována bez závad."}       ' Debug Console je správně nainstalována
  Public ST_DC_INSTALLED_NOT_OK()                      As String = {"Debug Console is not installed properly.", _
                                                           "Debug Console není nainstalována správně."}        ' Debug Console není kompletně nainstalována
  Public ST_DC_UNINSTALL_OK()               As String = {"Uninstall succeeded", _
                                                           "Odinstalování proběhlo úspěšně"}
  Public ST_DC_UNINSTALL_NOT_OK()               As String = {"Debug Console was not uninstalled properly.", _
                                                           "Debug Consoli se nepodařilo zcela odstranit."}
  Public ST_DC_UNINSTALL_MANUALLY()               As String = {"Code of Debug Console in the file [ {0} ] must be uninstalled manually.", _
                                                           "Kód Debug Console v souboru [ {0} ] musí být odstraněn ručně."}


  Public ST_DC_INSTALLING()                 As String = {"Installing Debug Console into mission [ {0} ] ...", _
                                                           "Instaluji Debug Consoli do mise [ {0} ] ..."}      ' instaluje se ... Debug Console do mise
  ''' <summary>
  ''' This template has two slots: {0} inside the brackets and {1} after the ellipsis. Formatting it
  ''' with only one argument raises FormatException.
  ''' </summary>
  Public ST_DC_CREATING_DIR()                As String = {"Creting subfolder [ {0} ]... {1}", _
                                                            "Vytvářím podsložku [ {0} ]... {1}"}    ' Vytvářím podsložku [ {0} ]
  ''' <summary>
  ''' It uses the same two-slot layout as ST_DC_CREATING_DIR, so callers must supply both values.
  ''' </summary>
  Public ST_DC_INSTALLING_FILE()            As String = {"Installing file [ {0} ]... {1}", _
                                                           "Instaluji soubor [ {0} ]... {1}"}  ' instaluje se soubor [ {0} ] ....
  Public ST_DC_INSTALL_OK()                 As String = {"Installation succeeded.", _
                                                           "Instalace proběhla úspěšně"}
  Public ST_DC_INSTALL_NOT_OK()               As String = {"Debug Console was not installed properly.", _
                                                           "Debug Consoli se nepodařilo nainstalovat správně."}
  ''' <summary>
  ''' DC_ReadMe.txt is written into both language entries, so renaming that file means editing both
  ''' strings.
  ''' </summary>
  Public ST_CHECK_README()              As String = {"Read the DC_ReadMe.txt file installed.", _
                                                       "Přečtěte si nainstalovaný soubor DC_ReadMe.txt."}

End Module
