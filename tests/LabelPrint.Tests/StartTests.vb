Imports System.Reflection

''' <summary>
''' The main window and the licence screens, as a user reaches them from the start.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub FirstStartCreatesTheFoldersAndSettings()
        For Each folder In {"labels", "license", "data", "pages", "settings", "images"}
            Assert.True(Directory.Exists(Documents & "/" & folder), folder)
        Next
        Assert.Equal("1", New Utilities().readXmlValue(Documents & "\settings\Settings.xml", "//settings/language"))
        Assert.Equal("Gray", New Utilities().loadColors("Standard")("gray"))
        Run(Sub()
                Assert.Equal("New", Main.btnNew.Text)
                Assert.False(Main.btnMasterEditor.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub WithoutLicenceEachGatedActionRefusesAndOpensRegister()
        Dim refusal As String = Words("frmMain")("msgNoValidLicense")
        For Each button As String In {"btnNew", "btnOpen", "btnWizardTab", "btnProperties", "btnAlign", "btnManageFolders", "btnMasterEditor"}
            Dim handler As MethodInfo = GetType(frmMain).GetMethod(button & "_Click", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim seen = Answering(DialogResult.OK, Sub() handler.Invoke(Main, {Main, EventArgs.Empty}))
            Assert.Equal({refusal}, seen)
            Run(Sub()
                    Assert.NotNull(OpenChild(Of frmRegister)())
                    Assert.Null(OpenChild(Of frmLabelEditor)())
                    CloseChildren()
                End Sub)
        Next
    End Sub

    <Fact>
    Public Sub RegisterRefusesAnEmptyOrMalformedEmail()
        Run(Sub()
                Main.btnToolsTab.PerformClick()
                Main.btnRegister.PerformClick()
                Dim register As frmRegister = OpenChild(Of frmRegister)()
                register.txtName.Text = "John Smith"
                register.txtCompanyName.Text = "Contoso"
                register.txtEmail.Text = ""
                Assert.Equal("field cannot be empty", register.epErrorProvider.GetError(register.txtEmail))
                register.txtEmail.Text = "john.smith@"
                Assert.Equal("invalid email", register.epErrorProvider.GetError(register.txtEmail))
                register.txtEmail.Text = "john.smith@contoso.com"
                Assert.Equal("", register.epErrorProvider.GetError(register.txtEmail))
                CloseChildren()
            End Sub)
    End Sub

    <Fact>
    Public Sub RegisterPrintsItsSheetThroughThePreview()
        Dim printed As New List(Of String)
        Run(Sub()
                Main.btnToolsTab.PerformClick()
                Main.btnRegister.PerformClick()
            End Sub)
        Dim register As frmRegister = Nothing
        Run(Sub()
                register = OpenChild(Of frmRegister)()
                register.txtName.Text = "John Smith"
                AddHandler register.printDoc.PrintPage, Sub(s, e) printed.Add(register.txtName.Text)
            End Sub)
        ' The preview draws its page when it shows; the answer waits for that.
        Dim seen = Answering(DialogResult.Cancel, Sub() register.btnPrint.PerformClick(), Sub(f)
                                                                                              For i As Integer = 1 To 100
                                                                                                  If printed.Count > 0 Then Exit For
                                                                                                  Application.DoEvents()
                                                                                                  Threading.Thread.Sleep(50)
                                                                                              Next
                                                                                          End Sub)
        Assert.Equal({"frmPrintPreview"}, seen)
        Assert.Equal({"John Smith"}, printed)
        Run(AddressOf CloseChildren)
    End Sub

    <Fact>
    Public Sub ActivateRefusesAFileThatDoesNotValidate()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "<License><Companyname>Contoso</Companyname></License>")
        Dim activate As frmActivate = Nothing
        Run(Sub()
                activate = New frmActivate
                activate.Show()
                activate.txtCompanyName.Text = "Contoso"
                activate.txtEmail.Text = "john.smith@contoso.com"
                GetType(frmActivate).GetField("licensePath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(activate, file)
            End Sub)
        Dim seen = Answering(DialogResult.OK, Sub() activate.btnActivate.PerformClick())
        Assert.Equal({Words("frmActivate")("msgInvalidLicenseFile")}, seen)
        Assert.False(IO.File.Exists(Documents & "/license/license.alpl"))
        Run(Sub() activate.Close())
    End Sub

    <Fact>
    Public Sub CheckLicenceSaysThereIsNone()
        Run(Sub()
                Main.btnHelpTab.PerformClick()
                Main.btnLicense.PerformClick()
                Assert.Equal(Words("frmLicense")("msgPiracy"), OpenChild(Of frmLicense)().txtInfo.Text)
                CloseChildren()
            End Sub)
    End Sub

    <Fact>
    Public Sub QuitAsksBeforeClosing()
        Dim main As frmMain = Nothing
        Run(Sub()
                main = New frmMain
                main.Show()
            End Sub)
        Dim seen = Answering(DialogResult.Cancel, Sub() main.btnQuit.PerformClick())
        Assert.Equal({Words("frmMain")("msgQuit")}, seen)
        Run(Sub() Assert.True(main.Visible))
        Answering(DialogResult.OK, Sub() main.btnQuit.PerformClick())
        Run(Sub() Assert.True(main.IsDisposed))
    End Sub
End Class
