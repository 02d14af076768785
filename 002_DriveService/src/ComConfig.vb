' Runs the communication settings window. In it the user picks a serial, CAN IXXAT or EtherCAT
' link, opens or closes it, and gets the last used settings back. The start/stop button passes the
' work to the ComPortManagement, CANopenIxxatManagement or EthercatManagement module named by the
' checked option. It then locks or unlocks the group boxes and, after a successful open, writes
' LastPeripheral.xml. UpdateInterface reads that file back each time the window's visibility
' changes, while Load uses DriveServer.ini to decide whether the EtherCAT and IXXAT options can be
' used. The shared CommunicationConfig.PeripheralState decides which half of the button runs (1
' means a link is open), and the EtherCAT combo boxes are owner drawn with tooltips sized and
' painted by the ttEcNic handlers.
Imports System.Runtime.InteropServices
Imports System.Text

Public NotInheritable Class ComConfig
    ''' <summary>
    ''' ANSI entry point of the Windows profile API. It copies a key's value from an ini file into
    ''' the buffer, at most nSize - 1 characters plus a terminator, and copies lpDefault when the
    ''' section, key or file is missing.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias _
    "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal _
    lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString _
    As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName _
    As String) As Integer

    ' Text of the tip that ttEcNic shows for the hovered interface, which its Popup measures
    Private EcNicTipText As String = ""

    '--------------------------------------------------------------
    '-- Function IsEthercatAutorized
    '-- Retour bool : true si moteur
    '   EtherCAT autorisé dans DriveServer.ini
    '--------------------------------------------------------------
    Public Function IsEthercatAutorized() As Boolean
        Dim ini As String
        Dim affic As String = ""

        ' The ini file sits under AllUsersDataPath, the same folder that holds LastPeripheral.xml
        ' written by MiseAJourFichierConfig.
        ini = AllUsersDataPath & "\DriveStudio\DriveServer\DriveServer.ini"

        Try
            Dim st As New StringBuilder(50)

            ' The default is empty, so a missing file or key leaves the buffer empty and EtherCAT
            ' counts as not authorized. Only the exact value ETHERCAT passes, and the comparison
            ' is case sensitive, so "Ethercat" returns False.
            GetPrivateProfileString("Periph", "Periph2", "", st, st.Capacity, ini)
            affic = st.ToString
            If affic = "ETHERCAT" Then
                Return True
            Else
                Return False
            End If
        Catch
            ' Any exception while building the path or reading the file is turned into "not
            ' authorized" instead of reaching the caller.
            Return False
        End Try

    End Function

    '--------------------------------------------------------------
    '-- Function IsIxxatDriversInstalled
    '-- Retour bool : true si moteur
    '   IXXAT Drivers installés
    '--------------------------------------------------------------
    Public Function IsIxxatDriversInstalled() As Boolean
        Dim ini As String
        Dim affic As String = ""

        ini = AllUsersDataPath & "\DriveStudio\DriveServer\DriveServer.ini"

        Try
            Dim st As New StringBuilder(50)

            ' Same lookup as IsEthercatAutorized but on key Periph1 of section Periph. Only the
            ' exact, case-sensitive value IXXAT returns True, and a missing file or key returns
            ' False.
            GetPrivateProfileString("Periph", "Periph1", "", st, st.Capacity, ini)
            affic = st.ToString
            If affic = "IXXAT" Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try

    End Function

    '-------------------------------------------------------
    '-- Fonction: Ouvrir ou fermer le port de communication
    '-------------------------------------------------------
    Private Sub Btn_StartStopCOM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_StartStopCOM.Click

        ' PeripheralState 1 means a link is open, so the button stops it. Any other value (0 after
        ' a clean stop, -1 after a failure) goes to the connect branch.
        If CommunicationConfig.PeripheralState = 1 Then
            '----------------------------------------------------------------------------------
            '-- Perhipherique deja installe : le deconnecter
            '----------------------------------------------------------------------------------
            Try
                ' The link to close is chosen by the option checked now, so this relies on that
                ' option still naming the link that was opened. VerrouillerInterface disables the
                ' group boxes while a link is open.
                If Opt_Serial.Checked Then
                    ComPortManagement.RS232_Disconnect()
                ElseIf Opt_CanIxxat.Checked Then
                    CANopenIxxatManagement.CAN_IXXAT_Disconnect()
                ElseIf Opt_Ethercat.Checked Then
                    EthercatManagement.Ethercat_Disconnect()
                End If

                ' Unlocking also puts the button caption back to text index 6, the start label.
                DeverrouillerInterface()

                CommunicationConfig.PeripheralState = 0
                CommunicationConfig.PeripheralInfos = ""

            Catch
                ' When a disconnect throws, the window is still unlocked and the peripheral is
                ' marked failed (-1) with no type, so the next click takes the connect branch
                ' instead of trying to stop again.
                DeverrouillerInterface()

                CommunicationConfig.PeripheralInfos = ""
                CommunicationConfig.PeripheralState = -1
                CommunicationConfig.PeripheralType = -1
            End Try
        Else
            '----------------------------------------------------------------------------------
            '-- Perhipherique non installe : installation
            '----------------------------------------------------------------------------------
            Try
                '-------------------------------------------
                '-- Liaison série
                '-------------------------------------------
                If Opt_Serial.Checked Then
                    ' On success the group boxes are locked before the settings are saved, so a
                    ' failed save still leaves the window looking connected. On failure the window
                    ' is unlocked and PeripheralState is whatever the connect call left.
                    If ComPortManagement.RS232_Connect() = True Then
                        VerrouillerInterface()
                        MiseAJourFichierConfig()
                    Else
                        DeverrouillerInterface()
                    End If

                    '-------------------------------------------
                    '-- CAN IXXAT
                    '-------------------------------------------
                ElseIf Opt_CanIxxat.Checked Then
                    ' Same pattern as the serial branch, using the IXXAT module's connect result.
                    If CANopenIxxatManagement.CAN_IXXAT_Connect = True Then
                        VerrouillerInterface()
                        MiseAJourFichierConfig()
                    Else
                        DeverrouillerInterface()
                    End If

                    '-------------------------------------------
                    '-- Ethernet cat
                    '-------------------------------------------
                ElseIf Opt_Ethercat.Checked Then
                    ' Same pattern again for EtherCAT: lock and save only when the connect call
                    ' returns True.
                    If EthercatManagement.Ethercat_Connect() = True Then
                        VerrouillerInterface()
                        MiseAJourFichierConfig()
                    Else
                        DeverrouillerInterface()
                    End If

                Else
                    ' With no option checked nothing is opened; only the peripheral type is
                    ' cleared.
                    CommunicationConfig.PeripheralType = -1
                End If

                '-- Si on a bien ouvert le port COM : fermeture de la fenetre de dialogue
                If CommunicationConfig.PeripheralState = 1 Then Call Btn_Close_Click(Nothing, New System.EventArgs)

            Catch
                ' A link that opened stays open, so it can still be stopped, when only the XML save
                ' failed. Any other exception in connect or lock is reported as a failure.
                If CommunicationConfig.PeripheralState = 1 Then Exit Try
                ' Reached only when PeripheralState is not 1. The window returns to its unlocked
                ' look and the peripheral is marked failed with no type, so the button offers
                ' start again.
                DeverrouillerInterface()
                CommunicationConfig.PeripheralInfos = ""
                CommunicationConfig.PeripheralState = -1
                CommunicationConfig.PeripheralType = -1
            End Try
        End If

    End Sub

    '----------------------------------------------------------------
    '-- Verrouiller l'interface
    '----------------------------------------------------------------
    Public Sub VerrouillerInterface()

        ' Only GroupBoxes directly in the form's Controls collection are disabled, which also
        ' disables every control inside them. Controls placed outside a group box keep their
        ' state.
        For Each MyControl As Control In Controls
            If TypeOf MyControl Is System.Windows.Forms.GroupBox Then
                MyControl.Enabled = False
            End If
        Next

        ' Caption index 18 is the one TranslateForm uses while PeripheralState is 1, so the button
        ' keeps the same label after a language change.
        Btn_StartStopCOM.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 18, "", "", "", "")

    End Sub

    '--------------------------------------------------------------------------
    '-- Deverrouiller l'interface
    '--------------------------------------------------------------------------
    Public Sub DeverrouillerInterface()

        ' Mirror of VerrouillerInterface: the same top-level GroupBoxes are enabled again and the
        ' caption returns to index 6, the label TranslateForm uses when no link is open.
        For Each MyControl As Control In Controls
            If TypeOf MyControl Is System.Windows.Forms.GroupBox Then
                MyControl.Enabled = True
            End If
        Next

        Btn_StartStopCOM.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 6, "", "", "", "")

    End Sub

    '-------------------------------------------
    '-- Fermer le verrou de la fenetre
    '-------------------------------------------
    Public Sub VerrouillerFenetre()

        ' Unlike VerrouillerInterface, this also disables both buttons and shows the wait cursor,
        ' so nothing on the window reacts during a long operation. The caption is left unchanged.
        For Each MyControl As Control In Controls
            If TypeOf MyControl Is System.Windows.Forms.GroupBox Then
                MyControl.Enabled = False
            End If
        Next
        Btn_StartStopCOM.Enabled = False
        Btn_Close.Enabled = False
        ' Cursor.Current lasts only until the next message processing resets it, so the wait
        ' cursor shows while the calling code keeps the UI thread busy.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

    End Sub

    '-------------------------------------------
    '-- Ouvrir le verrou de la fenetre
    '-------------------------------------------
    Public Sub DeverrouillerFenetre()

        ' Undoes VerrouillerFenetre. It enables the group boxes and both buttons no matter what
        ' state they had before the lock, and restores the default cursor.
        For Each MyControl As Control In Controls
            If TypeOf MyControl Is System.Windows.Forms.GroupBox Then
                MyControl.Enabled = True
            End If
        Next
        Btn_StartStopCOM.Enabled = True
        Btn_Close.Enabled = True
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    '------------------------------------------------------------------------------
    '-- Rafraichir la liste des ports série
    '------------------------------------------------------------------------------
    Private Sub Btn_RefreshRS232_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_RefreshRS232.Click
        ' Only the serial port list is rebuilt. UpdateInterface is not run again here, so the
        ' saved port is not reselected by this click.
        Call ComPortManagement.InitComConfigInterface()
    End Sub

    '------------------------------------------------------------------------------
    '-- Rafraichir la liste des réfrences CAN IXXAT
    '------------------------------------------------------------------------------
    Private Sub Btn_RefreshIXXAT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_RefreshIXXAT.Click
        ' Rebuilds only the IXXAT interface list, without reapplying the saved selection.
        Call CANopenIxxatManagement.InitComConfigInterface()
    End Sub

    '------------------------------------------------------------------------------
    '-- Rafraichir la liste des reseaux EtherCat
    '------------------------------------------------------------------------------
    Private Sub Btn_RefreshEthercat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_RefreshEthercat.Click
        ' Rebuilds only the EtherCAT interface list, without reapplying the saved selection.
        Call EthercatManagement.InitComConfigInterface()
    End Sub

    '------------------------------
    '-- Interface série
    '------------------------------
    Private Sub Opt_Serial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Opt_Serial.CheckedChanged
        ' The three option handlers keep exactly one settings group box visible. Each acts only
        ' when its own option becomes checked, because CheckedChanged also fires on the option
        ' that gets unchecked.
        If Opt_Serial.Checked = True Then
            '-- Afficher seulement la liaison série
            GB_Ethercat.Visible = False
            GB_CanIXXAT.Visible = False
            GB_Serial.Visible = True
        End If
    End Sub
    '----------------------------------------
    '-- Interface CANopen via IXXAT CAN
    '----------------------------------------
    Private Sub Opt_CanIxxat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Opt_CanIxxat.CheckedChanged
        If Opt_CanIxxat.Checked = True Then
            '-- Afficher seulement le can IXXAT
            GB_Ethercat.Visible = False
            GB_Serial.Visible = False
            GB_CanIXXAT.Visible = True
        End If
    End Sub

    '------------------------------
    '-- Interface Ethercat
    '------------------------------
    Private Sub Opt_Ethercat_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Opt_Ethercat.CheckedChanged
        If Opt_Ethercat.Checked Then
            '-- Afficher seulement EtherCat
            GB_Serial.Visible = False
            GB_CanIXXAT.Visible = False
            GB_Ethercat.Visible = True
        End If
    End Sub

    '-------------------------------------------------------
    '-- Afficher ou pas l'interface
    '-------------------------------------------------------
    Private Sub ComConfig_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Fires on hiding as well as showing, so each time the window is shown again the settings
        ' saved in LastPeripheral.xml are reapplied to the options and lists.
        UpdateInterface()
    End Sub

    Private Sub ComConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '---- si pas de connection en cours
        If CommunicationConfig.PeripheralState <> 1 Then Opt_Serial.Checked = True

        '---- état des options
        Try
            ' Without authorization the EtherCAT option is hidden, not disabled. UpdateInterface
            ' tests Visible for this option and Enabled for the IXXAT one, matching what is set
            ' here.
            If IsEthercatAutorized() Then
                Opt_Ethercat.Visible = True
            Else
                Opt_Ethercat.Visible = False
            End If
        Catch ex As Exception
        End Try

        ' IXXAT stays visible but greyed out when DriveServer.ini does not name its drivers.
        If (IsIxxatDriversInstalled() = True) Then
            Opt_CanIxxat.Enabled = True
        Else
            Opt_CanIxxat.Enabled = False
        End If

    End Sub

    '-----------------------------------------------------------------------------------------
    '-- Traduire la fenetre
    '-----------------------------------------------------------------------------------------
    Public Sub TranslateForm()

        '-------- Form title
        Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 1, "", "", "", "")
        '---------- Communication configuration
        GB_CommunicationType.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 2, "", "", "", "")
        ' Every caption comes from GlobalProc.Translate with section ComConfig, key Interface and
        ' a numeric index. The three Refresh buttons share index 11.
        Opt_Serial.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 3, "", "", "", "")
        Opt_CanIxxat.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 4, "", "", "", "")
        Opt_Ethercat.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 5, "", "", "", "")

        '---------- Start/Stop serial port watchdog
        If CommunicationConfig.PeripheralState = 1 Then
            ' The start/stop caption follows PeripheralState, using the same indexes 18 and 6 that
            ' VerrouillerInterface and DeverrouillerInterface set.
            Btn_StartStopCOM.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 18, "", "", "", "")
        Else
            Btn_StartStopCOM.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 6, "", "", "", "")
        End If
        '----------- Close
        Btn_Close.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 7, "", "", "", "")
        '----------- Com RS232
        GB_Serial.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 8, "", "", "", "")
        Lbl_ComPort.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 9, "", "", "", "")
        Lbl_ComSpeed.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 10, "", "", "", "")
        Btn_RefreshRS232.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 11, "", "", "", "")
        '------------ Ethercat
        GB_Ethercat.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 12, "", "", "", "")
        Lbl_EthercatConnectType.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 13, "", "", "", "")
        Lbl_EthercatFramesType.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 14, "", "", "", "")
        Btn_RefreshEthercat.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 11, "", "", "", "")
        '---------- Canopen Ixxat
        GB_CanIXXAT.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 15, "", "", "", "")
        Lbl_IXXAT_interface.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 16, "", "", "", "")
        Lbl_IXXAT_Speed.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 17, "", "", "", "")
        Btn_RefreshIXXAT.Text = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 11, "", "", "", "")

    End Sub

    '-------------------------------------------------------
    '-- Fermer la fenetre de config serie
    '-------------------------------------------------------
    Private Sub Btn_Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Close.Click
        ' Also called from the start/stop handler once a link has opened, with Nothing as sender.
        Me.Close()
    End Sub


    '----------------------------------------------------------------------------------------------------------
    '-- MiseAJourFichierConfig : enregistre la derniere configuration dans LastPeripheral.xml
    '----------------------------------------------------------------------------------------------------------
    Private Sub MiseAJourFichierConfig()
        Dim Idx As UShort

        Dim MyXmlConfigListElement As System.Xml.XmlElement
        Dim MyXmlCurrentConfigElement As System.Xml.XmlElement
        Dim MyXmlConfigElementParam As System.Xml.XmlElement

        Dim MyXmlPeriphType As System.Xml.XmlElement


        ' Five parameter slots, written as PeripheralParam1 to PeripheralParam5. Each link uses
        ' its first two or three slots, and the rest are written as empty elements so the file
        ' layout is the same for every link type.
        Dim XMLNewLastConfig(4) As String
        Dim newPeriphType As String = ""
        '--- vide la liste
        For Idx = 0 To 4
            XMLNewLastConfig(Idx) = ""
        Next

        '---- création du nouveau fichier de config
        If Opt_Serial.Checked = True Then

            '----------------------------------------------------------------
            '-- liaison série
            '----------------------------------------------------------------
            newPeriphType = "0"
            ' Serial stores both combo texts as displayed, for example COM3 and the speed text.
            ' UpdateInterface later strips COM from Param1 to recover the port number.
            XMLNewLastConfig(0) = CboSelectComPort.Text
            XMLNewLastConfig(1) = CboSelectComSpeed.Text

        ElseIf Opt_CanIxxat.Checked = True Then

            '----------------------------------------------------------------
            '-- liaison CAN IXXAT
            '----------------------------------------------------------------
            newPeriphType = "1"

            ' For IXXAT the value saved is the entry of the combo's Tag at the selected position,
            ' not the displayed text, so Tag must hold a list parallel to the items.
            ' UpdateInterface parses it with CLng and looks it up in Tag again. With no selection
            ' Param1 stays empty.
            If CboSelectIXXATInterface.SelectedIndex <> -1 Then XMLNewLastConfig(0) = CboSelectIXXATInterface.Tag(CboSelectIXXATInterface.SelectedIndex).ToString
            XMLNewLastConfig(1) = CboSelectIXXATSpeed.Text
            ' If neither SDO option is checked, SDO1 is written; UpdateInterface uses the same
            ' fallback when reading.
            If Opt_SDO1.Checked Then
                XMLNewLastConfig(2) = "SDO1"
            ElseIf Opt_SDO2.Checked Then
                XMLNewLastConfig(2) = "SDO2"
            Else
                XMLNewLastConfig(2) = "SDO1"
            End If

        ElseIf Opt_Ethercat.Checked = True Then

            '-- liaison Ethercat
            newPeriphType = "2"
            ' EtherCAT keeps the interface by its displayed text, which UpdateInterface compares
            ' item by item; the two types are also stored as text.
            If CboSelectEthercatInterface.SelectedIndex <> -1 Then XMLNewLastConfig(0) = CboSelectEthercatInterface.Text
            XMLNewLastConfig(1) = CboSelectEthercatConnType.Text
            XMLNewLastConfig(2) = cboSelectEthercatFrType.Text
        End If

        '-------- Nouveau fichier xml
        Dim MyXmlDocument As New System.Xml.XmlDocument

        '-- Instruction de traitement xml
        Dim MyXmlInstruct As System.Xml.XmlProcessingInstruction = MyXmlDocument.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8""")
        ' The document is built from scratch each time and Save overwrites the file, so it only
        ' ever holds the latest configuration. For serial COM3 it becomes
        ' ConfigurationList/LastConfiguration with PeripheralType 0, PeripheralParam1 COM3,
        ' PeripheralParam2 the speed text and Param3 to Param5 empty. A save error throws back to
        ' the start/stop handler, whose Catch keeps an already open link open.
        MyXmlDocument.AppendChild(MyXmlInstruct)
        '-- Ajout d'un element "configurationlist"
        MyXmlConfigListElement = MyXmlDocument.CreateElement("ConfigurationList")
        MyXmlDocument.AppendChild(MyXmlConfigListElement)
        '-- Ajout de la derniere configuration
        MyXmlCurrentConfigElement = MyXmlDocument.CreateElement("LastConfiguration")
        MyXmlConfigListElement.AppendChild(MyXmlCurrentConfigElement)
        '-- Ajout du type de periphherique
        MyXmlPeriphType = MyXmlDocument.CreateElement("PeripheralType")
        MyXmlPeriphType.InnerText = newPeriphType
        MyXmlCurrentConfigElement.AppendChild(MyXmlPeriphType)
        '-- ajout des parametres dun element
        For Idx = 0 To 4
            ' Names are built from Idx + 1, so slot 0 becomes PeripheralParam1 and slot 4 becomes
            ' PeripheralParam5, the names UpdateInterface matches.
            MyXmlConfigElementParam = MyXmlDocument.CreateElement("PeripheralParam" & (Idx + 1).ToString)
            MyXmlConfigElementParam.InnerText = XMLNewLastConfig(Idx)
            MyXmlCurrentConfigElement.AppendChild(MyXmlConfigElementParam)
        Next Idx
        '-- Enregistrement du fichier XML
        MyXmlDocument.Save(AllUsersDataPath & "\DriveStudio\DriveServer\LastPeripheral.xml")

    End Sub

    '------------------------------------------------------
    '-- Mettre a jour l'interface grahique
    '------------------------------------------------------
    Public Sub UpdateInterface()
        Dim i As UShort
        Dim MyXmlNodeListConfig As System.Xml.XmlNodeList
        Dim MyXmlCurrentConfigElement As System.Xml.XmlNode
        Dim MyXmlNodeConfig As System.Xml.XmlNode

        Dim MyXmlDocument As New System.Xml.XmlDocument

        Dim oldPeriphType As String = ""
        ' A slot stays Nothing when the file has no matching element.
        Dim oldConfig(4) As String

        '-------- Lecture du fichier XML si existant
        If My.Computer.FileSystem.FileExists(AllUsersDataPath & "\DriveStudio\DriveServer\LastPeripheral.xml") Then

            '---- chargement du fichier xml
            MyXmlDocument.XmlResolver = Nothing
            ' With XmlResolver set to Nothing before Load, external resources the file names are
            ' not fetched. If the file does not exist, nothing in the window changes.
            MyXmlDocument.Load(AllUsersDataPath & "\DriveStudio\DriveServer\LastPeripheral.xml")

            '---- lecture de la derniere configuration
            MyXmlNodeListConfig = MyXmlDocument.DocumentElement.GetElementsByTagName("LastConfiguration")
            '---- analyse des noeuds pour trouver les elements
            For Each MyXmlCurrentConfigElement In MyXmlNodeListConfig
                '-- lecture de tous les elements fils (parametres)
                For Each MyXmlNodeConfig In MyXmlCurrentConfigElement.ChildNodes

                    ' Children are matched by local name, so their order in the file does not
                    ' matter and unknown children are ignored. If there are several
                    ' LastConfiguration elements, a later one overwrites values an earlier one
                    ' set.
                    If MyXmlNodeConfig.LocalName = "PeripheralType" Then
                        oldPeriphType = MyXmlNodeConfig.InnerText

                    ElseIf MyXmlNodeConfig.LocalName = "PeripheralParam1" Then
                        oldConfig(0) = MyXmlNodeConfig.InnerText

                    ElseIf MyXmlNodeConfig.LocalName = "PeripheralParam2" Then
                        oldConfig(1) = MyXmlNodeConfig.InnerText

                    ElseIf MyXmlNodeConfig.LocalName = "PeripheralParam3" Then
                        oldConfig(2) = MyXmlNodeConfig.InnerText

                    ElseIf MyXmlNodeConfig.LocalName = "PeripheralParam4" Then
                        oldConfig(3) = MyXmlNodeConfig.InnerText

                    ElseIf MyXmlNodeConfig.LocalName = "PeripheralParam5" Then
                        oldConfig(4) = MyXmlNodeConfig.InnerText

                    End If
                Next MyXmlNodeConfig
            Next MyXmlCurrentConfigElement

            '---- selon le type de liaison
            Select Case oldPeriphType

                ' An empty or unknown PeripheralType matches no case and leaves the options as
                ' Load set them.
                Case "0" '--- liaison serie
                    Opt_Serial.Checked = True
                    Opt_Serial.PerformClick() 'On force le click car quand le radio est cliqué avant la callback est lancée, mais si le radio est déja coché...
                    Try
                        ' With an empty port list, only the serial option is checked; port and
                        ' speed are not restored.
                        If CboSelectComPort.Items.Count > 0 Then
                            ' Param1 is upper-cased and stripped of COM to get the port number, so
                            ' com4 gives 4, which is then looked for in Tag. A value that is not a
                            ' number from 0 to 255 makes CByte throw before the selection is
                            ' cleared, and the empty Catch keeps the current port and speed.
                            Dim i_oldComX As Byte = CByte(Replace(UCase$(oldConfig(0)), "COM", ""))
                            '-- Effacer ligne par coche
                            CboSelectComPort.SelectedIndex = -1
                            '-- Selection of new interface
                            For i = 0 To CboSelectComPort.Items.Count - 1
                                ' If no Tag entry matches, the combo is left with no selection,
                                ' but the saved speed text is still applied.
                                If CboSelectComPort.Tag(i) = i_oldComX Then
                                    CboSelectComPort.SelectedIndex = i
                                    Exit For
                                End If
                            Next i
                            '-- Type selection
                            CboSelectComSpeed.Text = oldConfig(1)
                        End If
                    Catch
                    End Try

                Case "1" '---- CAN IXXAT
                    ' If the IXXAT drivers are not installed, the saved link cannot be shown, so
                    ' the method stops with whichever option was checked before.
                    If Opt_CanIxxat.Enabled = False Then
                        Exit Sub
                    End If
                    Opt_CanIxxat.Checked = True
                    Opt_CanIxxat.PerformClick() 'On force le click car quand le radio est cliqué avant la callback est lancée, mais si le radio est déja coché...
                    Try
                        If CboSelectIXXATInterface.Items.Count > 0 Then
                            ' Param1 holds the Tag value written by MiseAJourFichierConfig. A
                            ' non-numeric value throws here, before anything is cleared, and the
                            ' Catch leaves the IXXAT controls as they are.
                            Dim i_oldIndex As Long = CLng(oldConfig(0))
                            '-- Effacer ligne par coche
                            CboSelectIXXATInterface.SelectedIndex = -1
                            '-- Selection of new interface
                            For i = 0 To CboSelectIXXATInterface.Items.Count - 1
                                If CboSelectIXXATInterface.Tag(i) = i_oldIndex Then
                                    CboSelectIXXATInterface.SelectedIndex = i
                                    Exit For
                                End If
                            Next i
                            '-- Type selection
                            CboSelectIXXATSpeed.Text = oldConfig(1)
                            '-- SDO radiobutton
                            If oldConfig(2) = "SDO1" Then
                                Opt_SDO1.Checked = True
                                ' SDO_RX and SDO_TX are set together with the option; both values
                                ' of the SDO2 pair are 0x40 above those of SDO1. Any saved value
                                ' other than SDO2 falls back to SDO1.
                                SDO_RX = &H600
                                SDO_TX = &H580
                            ElseIf oldConfig(2) = "SDO2" Then
                                Opt_SDO2.Checked = True
                                SDO_RX = &H640
                                SDO_TX = &H5C0
                            Else
                                Opt_SDO1.Checked = True
                                SDO_RX = &H600
                                SDO_TX = &H580
                            End If
                        End If
                    Catch
                    End Try

                Case "2" '----- Ethercat
                    ' EtherCAT is hidden when DriveServer.ini does not authorize it, and a saved
                    ' EtherCAT link is then not restored.
                    If Opt_Ethercat.Visible = False Then Exit Sub
                    Opt_Ethercat.Checked = True
                    Opt_Ethercat.PerformClick() 'On force le click car quand le radio est cliqué avant la callback est lancée, mais si le radio est déja coché...
                    Try
                        If CboSelectEthercatInterface.Items.Count > 0 Then
                            '-- Effacer ligne par coche
                            CboSelectEthercatInterface.SelectedIndex = -1
                            '-- Selection of new interface
                            For i = 0 To CboSelectEthercatInterface.Items.Count - 1
                                ' Interfaces are compared by displayed text, so an interface whose
                                ' text differs from the saved one is not found and the list stays
                                ' unselected.
                                If CboSelectEthercatInterface.Items(i) = oldConfig(0) Then
                                    CboSelectEthercatInterface.SelectedIndex = i
                                    Exit For
                                End If
                            Next i
                            '-- Type de connexion Ecat
                            CboSelectEthercatConnType.SelectedIndex = 0
                            ' Connection and frame types start from the first entry and move only
                            ' on an exact text match, so an unknown saved value falls back to
                            ' entry 0. An empty list makes the assignment of index 0 throw into
                            ' the Catch.
                            For i = 0 To CboSelectEthercatConnType.Items.Count - 1
                                If CboSelectEthercatConnType.Items(i) = oldConfig(1) Then
                                    CboSelectEthercatConnType.SelectedIndex = i
                                    Exit For
                                End If
                            Next i
                            '-- Type de trames Ecat
                            cboSelectEthercatFrType.SelectedIndex = 0
                            For i = 0 To cboSelectEthercatFrType.Items.Count - 1
                                If cboSelectEthercatFrType.Items(i) = oldConfig(2) Then
                                    cboSelectEthercatFrType.SelectedIndex = i
                                    Exit For
                                End If
                            Next i
                        End If
                    Catch
                    End Try

            End Select
        End If

    End Sub

    '----------------------------------------------------------------------
    '-- Dessin de la première ligne (pas la bonne)
    '----------------------------------------------------------------------
    Private Sub CboSelectEthercatConnType_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles CboSelectEthercatConnType.DrawItem
        Dim myTiptext As String
        Dim myTipTitle As String

        ' Index -1 has no item to draw, so the handler only hides the tooltip.
        If e.Index = -1 Then
            '-- Cette methode appelle apres la seconde (je vois pas l'interet...)
            ttEcType.Hide(Me)
            Exit Sub
        End If

        '-- Liste deroulante affichee
        If CboSelectEthercatConnType.DroppedDown Then
            '-- Dessin de l'element selectionne (curseur sur l'element)
            If (e.State And System.Windows.Forms.DrawItemState.Selected) = System.Windows.Forms.DrawItemState.Selected Then
                '-- Effacement du tooltip
                ttEcType.RemoveAll()
                '-- Souris non appuyee
                If Control.MouseButtons = 0 Then
                    '-- Definition du texte du tooltip (titre + texte)
                    ttEcType.ToolTipTitle = CboSelectEthercatConnType.Items(e.Index).ToString

                    ' textes
                    myTiptext = ""
                    myTipTitle = ""

                    '-- Selection des divers types de connexion
                    Select Case e.Index
                        '-- dynamic
                        Case 0
                            ' Only the first two entries have help text; any other index shows its
                            ' title with an empty text. The first text receives the selected
                            ' EtherCAT interface's text as its first extra argument.
                            myTiptext = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 19, CboSelectEthercatInterface.Text, "", "", "")
                            '-- dynamic_extended
                        Case 1
                            myTiptext = GlobalProc.Translate(LangueCourante, "ComConfig", "Interface", 20, "", "", "", "")
                    End Select
                    ' The tip appears three combo heights above the combo at the item's X and
                    ' hides after 5000 ms. It is rebuilt, after RemoveAll cleared the last one,
                    ' each time the highlighted item is redrawn while no mouse button is held.
                    ttEcType.Show(myTiptext, CboSelectEthercatConnType, New Point(e.Bounds.X, -CboSelectEthercatConnType.Height * 3), 5000)
                End If

                '-- Dessin de l'élément
                e.DrawBackground()
                ' DrawBackground paints the selection colour for the highlighted item, hence white
                ' text; other items get black text on a normal background.
                e.Graphics.DrawString(CboSelectEthercatConnType.Items(e.Index).ToString, e.Font, Brushes.White, New Point(e.Bounds.X, e.Bounds.Y))
            Else
                '-- Autres elements
                e.DrawBackground()
                e.Graphics.DrawString(CboSelectEthercatConnType.Items(e.Index).ToString, e.Font, Brushes.Black, New Point(e.Bounds.X, e.Bounds.Y))
            End If

            '-- Liste deroulante non affichee : selection de la premiere interface réseau
        Else
            ' With the list closed, the edit area is painted white with the item in black, without
            ' a highlight.
            e.Graphics.FillRectangle(Brushes.White, New Rectangle(e.Bounds.Location, e.Bounds.Size))
            e.Graphics.DrawString(CboSelectEthercatConnType.Items(e.Index).ToString, e.Font, Brushes.Black, New Point(e.Bounds.X, e.Bounds.Y))
        End If
    End Sub

    '----------------------------------------------------------------------
    '-- Methode appellee lors de la fermeture de la liste déroulante
    '----------------------------------------------------------------------
    Private Sub CboSelectEthercatConnType_Quit(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboSelectEthercatConnType.DropDownClosed
        '-- Suppression du tooltip
        ttEcType.RemoveAll()
    End Sub

    '----------------------------------------------------------------------
    '-- Dessin de la première ligne (pas la bonne)
    '----------------------------------------------------------------------
    Private Sub CboSelectEthercatInterface_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles CboSelectEthercatInterface.DrawItem
        Dim myTiptext As String
        Dim SizeString As SizeF

        '-- Premiere ligne (premier element)
        If e.Index = -1 Then
            '-- Cette methode appelle apres la seconde (je vois pas l'interet...)
            ttEcNic.Hide(Me)
            Exit Sub
        End If
        '-- Liste deroulante affichee
        If CboSelectEthercatInterface.DroppedDown Then
            '-- Dessin de l'element selectionne (curseur sur l'element)
            If (e.State And System.Windows.Forms.DrawItemState.Selected) = System.Windows.Forms.DrawItemState.Selected Then
                '-- Taille de la chaine de caracteres
                myTiptext = CboSelectEthercatInterface.Items(e.Index).ToString
                ' The item's text is measured to decide whether it fits inside the combo's width.
                SizeString = MeasureDisplayStr(myTiptext, CboSelectEthercatInterface.Font)
                '-- Effacement du tooltip
                ttEcNic.RemoveAll()
                '-- Creation du tooltip
                If (SizeString.Width > CboSelectEthercatInterface.Width) Then
                    '-- Affichage du tooltip si souris non appuyee
                    If Control.MouseButtons = 0 Then
                        ' The text is stored before Show because showing the tip raises Popup,
                        ' which sizes the tip from EcNicTipText.
                        EcNicTipText = myTiptext
                        ' At the item's Y plus the combo's height, the tip lands over the
                        ' highlighted row of the open list. Popup and Draw size it to the text and
                        ' paint it in highlight colours, so a long name appears as a selected row
                        ' extending past the list. The row itself is not painted in this branch.
                        ttEcNic.Show(myTiptext, CboSelectEthercatInterface, New Point(0, e.Bounds.Y + CboSelectEthercatInterface.Height))
                    End If
                Else
                    ' Text that fits is drawn in white on the selection background, with no
                    ' tooltip.
                    e.DrawBackground()
                    e.Graphics.DrawString(CboSelectEthercatInterface.Items(e.Index).ToString, e.Font, Brushes.White, New Point(e.Bounds.X, e.Bounds.Y))
                End If
            Else
                '-- Autres elements ...
                e.DrawBackground()
                e.Graphics.DrawString(CboSelectEthercatInterface.Items(e.Index).ToString, e.Font, Brushes.Black, New Point(e.Bounds.X, e.Bounds.Y))
            End If
            '-- Liste deroulante non affichee : selection de la premiere interface réseau
        Else
            ' With the list closed, the edit area is drawn white with black text, as in the
            ' connection type combo.
            e.Graphics.FillRectangle(Brushes.White, New Rectangle(e.Bounds.Location, e.Bounds.Size))
            e.Graphics.DrawString(CboSelectEthercatInterface.Items(e.Index).ToString, e.Font, Brushes.Black, New Point(e.Bounds.X, e.Bounds.Y))
        End If
    End Sub

    '----------------------------------------------------------------------
    '-- Methode appellee lors de la fermeture de la liste déroulante
    '----------------------------------------------------------------------
    Private Sub CboSelectEthercatInterface_Quit(ByVal sender As Object, ByVal e As System.EventArgs) Handles CboSelectEthercatInterface.DropDownClosed
        '-- Suppression du tooltip
        ttEcNic.RemoveAll()
    End Sub

    '----------------------------------------------------------------------
    '-- methode appellee lorsque le tooltip est dessiné....
    '----------------------------------------------------------------------
    Private Sub ttEcNic_Draw(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawToolTipEventArgs) Handles ttEcNic.Draw
        ' The highlight fill with white text makes the tip match the selected list row it covers.
        e.Graphics.FillRectangle(SystemBrushes.Highlight, New Rectangle(e.Bounds.Location, e.Bounds.Size))
        e.Graphics.DrawString(e.ToolTipText, e.AssociatedControl.Font, Brushes.White, e.Bounds.Location)
    End Sub

    '----------------------------------------------------------------------
    '-- methode appellee lorsque le tooltip est créé....
    '----------------------------------------------------------------------
    Private Sub ttEcNic_Popup(ByVal sender As Object, ByVal e As System.Windows.Forms.PopupEventArgs) Handles ttEcNic.Popup
        ' The tip is sized to the text of the hovered item that it shows, measured with the
        ' associated control's font.
        e.ToolTipSize = MeasureDisplayStr(EcNicTipText, e.AssociatedControl.Font)
    End Sub

    '----------------------------------------------------------------------
    '-- Function MeasureDisplayStr : taille d'affichage d'une chaine
    '----------------------------------------------------------------------
    Private Function MeasureDisplayStr(ByVal BannerText As String, ByVal Font_ As System.Drawing.Font) As System.Drawing.Size
        ' The 1x1 bitmap only supplies a Graphics to measure with; nothing is drawn on it.
        Dim objBitmap As New Bitmap(1, 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim objGraphics As Graphics = Graphics.FromImage(objBitmap)
        ' MeasureString supplies the height. Its width includes padding, so the width is taken
        ' from the character range measured below.
        Dim MeasureBanner As SizeF = objGraphics.MeasureString(BannerText, Font_)

        Dim fmt As New StringFormat
        Dim rect As New RectangleF(0, 0, 1000, 1000)
        ' A single range covering the whole text, laid out in a 1000 by 1000 box, so the measured
        ' width cannot exceed that box.
        Dim rng As New CharacterRange(0, BannerText.Length)
        Dim ranges() As CharacterRange = {rng}
        Dim lastregions() As Region

        fmt.SetMeasurableCharacterRanges(ranges)
        lastregions = objGraphics.MeasureCharacterRanges(BannerText, Font_, rect, fmt)

        rect = lastregions(0).GetBounds(objGraphics)

        ' Width is the right edge of the range plus one, converted to Integer; for example a right
        ' edge of 83.4 gives 84.4 and then 84. Height comes from MeasureString.
        Dim TextSize As New Size(rect.Right + 1, MeasureBanner.Height)

        ' The region, format, graphics and bitmap hold GDI+ resources and are released before
        ' returning.
        lastregions(0).Dispose()
        fmt.Dispose()
        objGraphics.Dispose()
        objBitmap.Dispose()

        ' Returned as a Size; ttEcNic_Popup assigns it to ToolTipSize and the DrawItem handler
        ' stores it in a SizeF.
        Return TextSize

    End Function


End Class
