' Main MDI window: it checks the license, builds the ribbon-style tab panels, and opens the editor
' and tool forms as children or through Utilities. It also draws its own window chrome. Dragging
' the title label moves the window and dragging the grip panel resizes it, each driven by a timer
' that polls the cursor. At load it creates the working folders, reads the license version and
' fills the button captions from a language table. That version string and the table are then read
' by every command handler. The background is repainted with a short delay: a repaint is requested
' on a worker thread, which is guarded by a mutex so that overlapping requests are dropped.
Imports System.ComponentModel
Imports System.Management
Imports System.Threading

Public Class frmMain

    ''' <summary>
    ''' Shared helper that opens forms by name, reads XML values, creates default settings and loads
    ''' language tables.
    ''' </summary>
    Dim util As New Utilities
    ''' <summary>
    ''' Localized strings keyed by name, filled in frmMain_Load. showRegisterNoLicense and
    ''' FormClosing index into it, so they rely on Load having run first.
    ''' </summary>
    Dim list As Hashtable
    ''' <summary>
    ''' Form location and cursor position at the last move step. MoveTmr_Tick moves the window by
    ''' how far the cursor has travelled since these were taken.
    ''' </summary>
    Dim oloc As New Point(0, 0)
    Dim ocur As New Point(Cursor.Position)
    ''' <summary>
    ''' Cursor position and form size captured once when a resize drag starts. They stay fixed until
    ''' the mouse is released.
    ''' </summary>
    Dim curPos As New Point(0, 0)
    Dim appSize As New Point(0, 0)
    ''' <summary>
    ''' License version read at load, or Nothing when the license check or file read failed. Nothing
    ''' blocks every licensed command through showRegisterNoLicense.
    ''' </summary>
    Public version As String

    Private mdiClientArea As MdiClient = Nothing

    ''' <summary>
    ''' Named mutex, so it is shared with any other process that opens the same name. It ensures at
    ''' most one delayed repaint is pending at a time.
    ''' </summary>
    Private m_mutex As New System.Threading.Mutex(False, "backgroundMutex")
    ''' <summary>
    ''' Delay in milliseconds before the deferred refresh runs.
    ''' </summary>
    Private Const BACKGROUNDELAY As Integer = 20
    ''' <summary>
    ''' Built once so each repaint thread can marshal Refresh onto the UI thread without allocating
    ''' a new delegate.
    ''' </summary>
    Private dlgt As New MethodInvoker(AddressOf Me.Refresh)

#Region "WndProc Override"

    ''' <summary>
    ''' Lets the base class handle message &amp;H14 first, then queues a delayed refresh. Every
    ''' other message passes straight through.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)

        Select Case m.Msg
            Case &H14
                MyBase.WndProc(m)
                StartRepaint()
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. WaitOne(0) returns at once, so if another repaint already holds the
    ''' mutex this request is simply dropped. Invoke blocks until Refresh finishes on the UI thread,
    ''' and the mutex is held for that whole time. A further &amp;H14 that Refresh itself triggers
    ''' therefore finds the mutex taken and does not start an endless chain of refreshes.
    ''' </summary>
    Private Sub RepaintBackground()
        Dim got As Boolean = m_mutex.WaitOne(0)

        If got Then
            Try
                Thread.Sleep(BACKGROUNDELAY)
                Me.Invoke(dlgt)
            Catch ex As ObjectDisposedException
                ' The form was closed during the delay, so there is nothing left to refresh.
            Catch ex As InvalidOperationException
                ' The window handle is already gone, so there is nothing left to refresh.
            Finally
                ' The mutex is released on the same thread that acquired it, even when Invoke
                ' throws.
                m_mutex.ReleaseMutex()
            End Try
        End If
    End Sub

    Private Sub StartRepaint()
        ' Background thread, so a pending repaint never keeps the process alive after the form
        ' closes.
        Dim t As New Thread(AddressOf RepaintBackground)
        t.IsBackground = True
        t.Start()
    End Sub
#End Region
#Region "Move/Resize"
    ''' <summary>
    ''' Captures the starting point of a resize drag.
    ''' </summary>
    Private Sub Sync()
        curPos = Cursor.Position
        appSize = Me.Size
    End Sub
    ''' <summary>
    ''' Re-bases the move reference on every call, so each move tick applies only the cursor
    ''' movement since the previous tick.
    ''' </summary>
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Starts polling the cursor while the title label is held down. A disabled title label raises
    ''' no mouse events, which is how moving is turned off while maximized.
    ''' </summary>
    Private Sub pnlBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub
    Private Sub MoveTmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MoveTmr.Tick
        ' Old location plus cursor delta. Example: form at (100,50) and cursor at (120,60); the
        ' cursor moves to (130,65), so the form moves to (110,55).
        Me.Location = oloc - ocur + Cursor.Position
        refpositions()
    End Sub
    Private Sub pnlBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub
    Private Sub pnlResize_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlResize.MouseDown
        RszTmr.Start()
        Sync()
    End Sub
    Private Sub pnlResize_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlResize.MouseUp
        RszTmr.Stop()
        Sync()
    End Sub

    Private Sub RszTmr_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RszTmr.Tick
        ' Unlike moving, this stays relative to the drag start, because refpositions does not
        ' touch curPos or appSize. Example: size 1000x500 and cursor at (1100,600) on press; with
        ' the cursor at (1150,620) the size becomes 1050x520.
        Me.Size = appSize - curPos + Cursor.Position
        refpositions()
    End Sub
#End Region
    Public Sub New()
        ' Registered before InitializeComponent so that errors raised while building the controls
        ' are also logged.
        AddHandler Application.ThreadException, AddressOf Me.OnThreadException
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf UnhandledExceptionEventRaised
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Receives unhandled exceptions from the UI thread and only logs them, so the application
    ''' keeps running.
    ''' </summary>
    Private Sub OnThreadException(ByVal sender As Object,
      ByVal e As System.Threading.ThreadExceptionEventArgs)

        Logger.log(e.Exception.ToString, "error")
    End Sub

    Public Sub UnhandledExceptionEventRaised(sender As Object, e As UnhandledExceptionEventArgs)
        ' Only a terminating exception is logged and reported to the user.
        If e.IsTerminating Then
            Logger.log(e.ExceptionObject, "error")
            frmMessagebox.showMessagebox("A Critical error occured and the program had to be terminated. Sorry for this inconvenience. Please sent the crash.log file in my documents/ALP to your ariës contact.", "A critical error occured", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnMinimize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMinimize.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub
    ''' <summary>
    ''' Toggles between maximized and restored. The window counts as maximized if either dimension
    ''' matches the working area or it sits at the origin.
    ''' </summary>
    Private Sub btnMaximize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMaximize.Click, lblTitle.MouseDoubleClick, lblTitleDisabled.MouseDoubleClick
        Dim screenHeight As Integer = Screen.PrimaryScreen.WorkingArea.Height
        Dim screenWidth As Integer = Screen.PrimaryScreen.WorkingArea.Width
        Dim oloc2 As New Point(0, 0)
        ' Restores to 1000x500, centred. On a 1920x1040 working area that gives Left (1920-1000)/2
        ' = 460 and Top (1040-500)/2 = 270. The title label is re-enabled and the resize grip
        ' shown again.
        If Me.Height = screenHeight Or Me.Width = screenWidth Or Me.Location = oloc2 Then
            Me.Size = New Size(1000, 500)
            Me.Left = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
            Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
            lblTitle.Enabled = True
            lblTitleDisabled.Visible = False
            pnlResize.Visible = True
        ElseIf Not (Me.Height = screenHeight) And Not (Me.Width = screenWidth) Then
            Me.Location = New Point(0, 0)
            Me.Size = New Size(Screen.PrimaryScreen.WorkingArea.Width, Screen.PrimaryScreen.WorkingArea.Height)
            lblTitle.Enabled = False
            lblTitleDisabled.Visible = True
            pnlResize.Visible = False
        End If
    End Sub
    Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Every close request, including btnClose and btnQuit, passes through this confirmation.
    ''' Cancel keeps the window open.
    ''' </summary>
    Private Sub frmMdi_FormClosing(sender As System.Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim result As Windows.Forms.DialogResult
        result = frmMessagebox.showMessagebox(list("msgQuit"), list("msgQuitTitle"), MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If result = Windows.Forms.DialogResult.Cancel Then
            e.Cancel = True
        End If
    End Sub


    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            ' Opens the help PDF from the install folder with whatever program the system
            ' associates with it.
            Dim path = System.Windows.Forms.Application.StartupPath() + "\Resources\Help.pdf"
            System.Diagnostics.Process.Start(path)
        End If
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Creates the working folders first, so the license folder exists before the license file
        ' is read.
        checkIntegrity()
        Dim license As New LicenseValidator
        If license.checkLicense Then
            Dim xmlDoc As New Xml.XmlDocument

            Try
                ' A missing or unreadable license file, or one without a Version element, lands in
                ' the Catch. Version is then Nothing and the program runs unlicensed.
                xmlDoc.Load(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\license\license.alpl")

                xmlDoc = license.getLicense(xmlDoc)
                version = xmlDoc.GetElementsByTagName("Version")(0).InnerText
            Catch ex As Exception
                version = Nothing

                Logger.log(ex.ToString, "debug")
            End Try
        Else
            version = Nothing
        End If

        ' Starts maximized to the working area. This matches the disabled-title state set further
        ' down.
        Me.Location = New Point(0, 0)
        Me.Size = New Size(Screen.PrimaryScreen.WorkingArea.Width, Screen.PrimaryScreen.WorkingArea.Height)

        setImage()

        ' Hides the master editor button unless the version equals one fixed string.
        If IsNothing(version) Then
            shutOutMaster()
        ElseIf Not IsNothing(version) And Not version.Equals("165428918") Then
            shutOutMaster()
        End If

        lblTitle.Enabled = False
        lblTitleDisabled.Visible = True
        btnFileTab.BackColor = Color.LightSteelBlue
        pnlFile.Visible = True
        ' The tab panels are stretched to the full working-area width so they span the maximized
        ' window.
        pnlFile.Size = New System.Drawing.Size(Screen.PrimaryScreen.WorkingArea.Width, pnlFile.Size.Height)
        pnlHelp.Visible = False
        pnlHelp.Size = New System.Drawing.Size(Screen.PrimaryScreen.WorkingArea.Width, pnlHelp.Size.Height)
        pnlTools.Visible = False
        pnlTools.Size = New System.Drawing.Size(Screen.PrimaryScreen.WorkingArea.Width, pnlTools.Size.Height)

        ' Loads the language table for this form. Each caption below is looked up by its key.
        list = util.ReadLanguagesWithNames("frmMain")
        ' labels
        btnFileTab.Text = list("file")
        btnNew.Text = list("new")
        btnOpen.Text = list("open")
        btnQuit.Text = list("QuitProgram")
        btnToolsTab.Text = list("tools")
        btnAlign.Text = list("btnAlign")
        btnRegister.Text = list("register")
        btnManageFolders.Text = list("btnManageFolders")
        btnProperties.Text = list("properties")
        btnHelpTab.Text = list("help")
        btnHelp.Text = list("help")
        btnAbout.Text = list("about")
        btnMailUs.Text = list("MailUs")
        btnWeb.Text = list("web")
        btnSupport.Text = list("OnlineSupport")
        btnMasterEditor.Text = list("btnMasterEditor")
        btnWizardTab.Text = list("wizard")
        btnLicense.Text = list("CheckLicense")
    End Sub

    Public Sub shutOutMaster()
        btnMasterEditor.Visible = False
    End Sub

    ''' <summary>
    ''' Creates the ALP folder under My Documents and its subfolders when they are missing. Default
    ''' Settings.xml and Colors.xml are written only when absent, so deleting either file restores
    ''' its defaults on the next start.
    ''' </summary>
    Private Sub checkIntegrity()
        If Not IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP") Then
            IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP")
        End If

        If Not IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\labels") Then
            IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\labels")
        End If
        If Not IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\license") Then
            IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\license")
        End If
        If Not IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\data") Then
            IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\data")
        End If
        If Not IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\pages") Then
            IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\pages")
        End If

        If Not IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\settings") Then
            IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\settings")
        End If

        If Not IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\images") Then
            IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\images")
        End If

        If Not IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\settings\Settings.xml") Then
            util.createDefaultSettings()
        End If
        If Not IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\settings\Colors.xml") Then
            util.createDefaultColorsets()
        End If
    End Sub

    Private Sub setImage()
        Dim newImage As Image
        ' The stream stays open while the image is in use. It throws if the file is missing.
        newImage = Image.FromStream(IO.File.OpenRead(Application.StartupPath + "\Resources\lorrorenStart.jpg"))
        ' Finds the MdiClient that hosts the child forms and gives it the start image. If none is
        ' present, the image is loaded but unused and mdiClientArea stays Nothing.
        For Each ctl As Control In Me.Controls
            If TypeOf ctl Is MdiClient Then
                ctl.BackColor = Color.SteelBlue
                ctl.BackgroundImage = newImage
                mdiClientArea = ctl
                Exit For
            End If
        Next
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        System.Diagnostics.Process.Start("http://www.lorroren-document.example/demo-videos-alp3")
    End Sub

    Private Sub btnAbout_Click(sender As Object, e As EventArgs) Handles btnAbout.Click
        util.openForm("About")
    End Sub


    Private Sub btnMailUs_Click(sender As Object, e As EventArgs) Handles btnMailUs.Click
        ' Only this launcher reports its failure in a message box, for example when no mail
        ' handler is registered.
        Try
            Process.Start("mailto:info@lorroren-document.example")
        Catch ex As Exception
            frmMessagebox.showMessagebox(ex.Message)
        End Try
    End Sub

    Private Sub btnWeb_Click(sender As Object, e As EventArgs) Handles btnWeb.Click
        System.Diagnostics.Process.Start("http://www.lorroren-document.example")

    End Sub

    Private Sub btnSupport_Click(sender As Object, e As EventArgs) Handles btnSupport.Click
        System.Diagnostics.Process.Start("http://www.lorroren-document.example/lorroren-support")

    End Sub


    Private Sub btnRegister_Click(sender As Object, e As EventArgs) Handles btnRegister.Click
        util.openForm("Register")
    End Sub
    ''' <summary>
    ''' btnWizardTab also fires tabButtons_Click, which only restores the tab colours. This handler
    ''' does the actual work of opening the wizard or prompting to register.
    ''' </summary>
    Private Sub btnWizardTab_Click(sender As Object, e As EventArgs) Handles btnWizardTab.Click
        If IsNothing(version) Then
            showRegisterNoLicense()
        Else
            util.openForm("Wizard")
        End If
    End Sub

    Private Sub btnProperties_Click(sender As Object, e As EventArgs) Handles btnProperties.Click
        If IsNothing(version) Then
            showRegisterNoLicense()
        Else
            util.openForm("Settings")
        End If
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        If IsNothing(version) Then
            showRegisterNoLicense()
        Else
            ' Only one editor is allowed. When one is already open nothing happens.
            If Not util.checkIfOpenInMain("Editor") Then

                ' Created and parented before the chooser dialog, so it must be closed again if
                ' the dialog is cancelled.
                Dim newFrm As New frmLabelEditor(version)
                newFrm.MdiParent = Me
                ' The setting must convert with CBool, for example "True" or "False". When false,
                ' the user picks the label type in a dialog; when true, the default category and
                ' name are read from the same file.
                If Not CBool(util.readXmlValue(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\settings\Settings.xml", "//settings/defaultLabel/default")) Then
                    Dim dialog As New frmLabelChooserDialog(version)
                    If dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                        newFrm.setDefaultCharacter(dialog.getDefaulCharactersOption)
                        newFrm.Show()
                        newFrm.newLabel(dialog.getLabelCategory, dialog.getLabelSort)
                    End If
                    dialog.Dispose()
                Else
                    newFrm.Show()
                    newFrm.newLabel(util.readXmlValue(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\settings\Settings.xml", "//settings/defaultCategory").ToString, util.readXmlValue(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\ALP" + "\settings\Settings.xml", "//settings/defaultLabel/name").ToString)
                End If
                ' Cancelling the chooser leaves the editor never shown, so it is closed here.
                If Not newFrm.Visible Then
                    newFrm.Close()
                End If

            End If
        End If

    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        If IsNothing(version) Then
            showRegisterNoLicense()
        Else
            If Not util.checkIfOpenInMain("Editor") Then
                ' The editor is created only after OK, so a cancelled open leaves nothing to clean
                ' up. It is shown before loadLabel is called.
                Dim dialog As New frmOpenDialog
                If dialog.ShowDialog = DialogResult.OK Then
                    Dim frm As New frmLabelEditor(version)
                    frm.MdiParent = Me
                    frm.Show()
                    frm.loadLabel(dialog.getPath())
                End If
                dialog.Dispose()
            End If
        End If
    End Sub

    Private Sub btnAlign_Click(sender As Object, e As EventArgs) Handles btnAlign.Click
        If IsNothing(version) Then
            showRegisterNoLicense()
        Else
            util.openForm("AlignPrinter")
        End If
    End Sub

    Private Sub btnMasterEditor_Click(sender As Object, e As EventArgs) Handles btnMasterEditor.Click
        If IsNothing(version) Then
            showRegisterNoLicense()
        ElseIf version.Equals("165428918") Then
            util.openForm("PageLayout")
        Else
            frmMessagebox.showMessagebox("You need the Master Edition to use this", "Invalid Version", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub btnManageFolders_Click(sender As Object, e As EventArgs) Handles btnManageFolders.Click
        If IsNothing(version) Then
            showRegisterNoLicense()
        Else
            util.openForm("FolderManager")
        End If
    End Sub

    ''' <summary>
    ''' Shows the localized "no valid license" message, then opens the register form so a license
    ''' can be entered.
    ''' </summary>
    Private Sub showRegisterNoLicense()
        frmMessagebox.showMessagebox(list("msgNoValidLicense"), list("msgNoValidLicenseTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        util.openForm("Register")
    End Sub

    Private Sub btnLicense_Click(sender As Object, e As EventArgs) Handles btnLicense.Click
        util.openForm("CheckLicense")
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnAbout.MouseEnter, btnAlign.MouseEnter, btnHelp.MouseEnter, btnMailUs.MouseEnter, btnManageFolders.MouseEnter, btnNew.MouseEnter, btnOpen.MouseEnter, btnProperties.MouseEnter, btnQuit.MouseEnter, btnRegister.MouseEnter, btnSupport.MouseEnter, btnWeb.MouseEnter, btnMasterEditor.MouseEnter, btnLicense.MouseEnter
        ' Late-bound access to ForeColor. Every listed sender is a control with that property, so
        ' the hover colour is white.
        sender.ForeColor = Color.White
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnAbout.MouseLeave, btnAlign.MouseLeave, btnHelp.MouseLeave, btnMailUs.MouseLeave, btnManageFolders.MouseLeave, btnNew.MouseLeave, btnOpen.MouseLeave, btnProperties.MouseLeave, btnQuit.MouseLeave, btnRegister.MouseLeave, btnSupport.MouseLeave, btnWeb.MouseLeave, btnMasterEditor.MouseLeave, btnLicense.MouseLeave
        sender.ForeColor = Color.SteelBlue
    End Sub

    ''' <summary>
    ''' LightSteelBlue marks the active tab and SteelBlue the inactive ones. Each tab case shows
    ''' exactly one of the three panels.
    ''' </summary>
    Private Sub tabButtons_Click(sender As Object, e As EventArgs) Handles btnFileTab.Click, btnHelpTab.Click, btnToolsTab.Click, btnWizardTab.Click

        Dim buttonName As String = CType(sender, Windows.Forms.Button).Name
        Select Case buttonName
            Case "btnFileTab"
                btnFileTab.BackColor = Color.LightSteelBlue
                btnToolsTab.BackColor = Color.SteelBlue
                btnHelpTab.BackColor = Color.SteelBlue
                btnWizardTab.BackColor = Color.SteelBlue
                pnlFile.Visible = True
                pnlHelp.Visible = False
                pnlTools.Visible = False
            Case "btnToolsTab"
                btnFileTab.BackColor = Color.SteelBlue
                btnToolsTab.BackColor = Color.LightSteelBlue
                btnHelpTab.BackColor = Color.SteelBlue
                btnWizardTab.BackColor = Color.SteelBlue
                pnlFile.Visible = False
                pnlHelp.Visible = False
                pnlTools.Visible = True
            Case "btnHelpTab"
                btnFileTab.BackColor = Color.SteelBlue
                btnToolsTab.BackColor = Color.SteelBlue
                btnHelpTab.BackColor = Color.LightSteelBlue
                btnWizardTab.BackColor = Color.SteelBlue
                pnlFile.Visible = False
                pnlHelp.Visible = True
                pnlTools.Visible = False
            Case "btnWizardTab"
                ' The wizard tab has no panel. It re-applies whichever tab is currently
                ' highlighted, so the visible panel and highlight stay as they were and the wizard
                ' button itself stays SteelBlue.
                If btnFileTab.BackColor = Color.LightSteelBlue Then
                    btnFileTab.BackColor = Color.LightSteelBlue
                    btnToolsTab.BackColor = Color.SteelBlue
                    btnHelpTab.BackColor = Color.SteelBlue
                    btnWizardTab.BackColor = Color.SteelBlue
                ElseIf btnToolsTab.BackColor = Color.LightSteelBlue Then
                    btnFileTab.BackColor = Color.SteelBlue
                    btnToolsTab.BackColor = Color.LightSteelBlue
                    btnHelpTab.BackColor = Color.SteelBlue
                    btnWizardTab.BackColor = Color.SteelBlue
                ElseIf btnHelpTab.BackColor = Color.LightSteelBlue Then
                    btnFileTab.BackColor = Color.SteelBlue
                    btnToolsTab.BackColor = Color.SteelBlue
                    btnHelpTab.BackColor = Color.LightSteelBlue
                    btnWizardTab.BackColor = Color.SteelBlue
                End If
        End Select
    End Sub
End Class
