' Lets a user activate the program by choosing a licence file and entering a company name and
' email address. The file picker only stores the chosen path, and the Activate button does all the
' work in order: it checks the input, loads and validates the licence through LicenseValidator,
' writes the name and email into Settings.xml, copies the licence into the ALP\license folder, and
' creates or updates activation.xml with encrypted values. All visible texts come from the
' language table loaded for this form. Dragging the title label moves the window by polling the
' cursor on a timer.
Imports System.IO
Imports System.Xml

Public Class frmActivate
    ''' <summary>
    ''' Stays Nothing until a file is picked, and the Activate button relies on that to detect a
    ''' missing licence.
    ''' </summary>
    Private licensePath As String = Nothing
    ''' <summary>
    ''' Snapshots of the form location and the cursor position, taken together so their difference
    ''' is the cursor's offset inside the form.
    ''' </summary>
    Private oloc As New Point(0, 0)
    Private ocur As New Point(Cursor.Position)
    Private util As New Utilities
    ''' <summary>
    ''' Localised texts keyed by control or message name, used for every caption and message box on
    ''' this form.
    ''' </summary>
    Private list As Hashtable = util.ReadLanguagesWithNames("frmActivate")

    ''' <summary>
    ''' Takes a fresh snapshot after each move, so the next tick only applies the cursor movement
    ''' since this one.
    ''' </summary>
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' While the mouse button is held on the title label, the timer repeatedly moves the form to
    ''' follow the cursor.
    ''' </summary>
    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        ' Example: the form was at (100,100) and the cursor at (150,110) at the last snapshot, and
        ' the cursor is now at (160,115), so the form moves to (110,105).
        Me.Location = (oloc - ocur) + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub frmActivate_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = list("title")
        lblTitle.Text = list("title")
        lblInfo.Text = list("lblInfo")
        lblCompanyName.Text = list("lblCompanyName")
        lblEmail.Text = list("lblEmail")
        btnSelectLicense.Text = list("btnSelectLicense")
        btnActivate.Text = list("btnActivate")
    End Sub

    ''' <summary>
    ''' Cancelling the dialog keeps any previously chosen path, and nothing about the file is
    ''' checked here.
    ''' </summary>
    Private Sub btnSelectLicense_Click(sender As Object, e As EventArgs) Handles btnSelectLicense.Click
        Dim openFileDialog As New OpenFileDialog
        openFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        openFileDialog.Filter = "ALP License File (*.alpl)|*.alpl"
        If openFileDialog.ShowDialog = DialogResult.OK Then
            licensePath = openFileDialog.FileName
        End If
    End Sub

    Private Sub btnActivate_Click(sender As Object, e As EventArgs) Handles btnActivate.Click

        ' Both text fields must be filled before the licence path is even looked at.
        If String.IsNullOrEmpty(txtCompanyName.Text) Or String.IsNullOrEmpty(txtEmail.Text) Then
            frmMessagebox.showMessagebox(list("msgRequiredFields"), list("msgRequiredFieldsTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf IsNothing(licensePath) Then
            frmMessagebox.showMessagebox(list("msgLicenseFile"), list("msgLicenseFileTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Dim doc As XmlDocument = New XmlDocument
            Dim validator As New LicenseValidator

            ' A result of Nothing, also for a file that can't be read or decrypted, means the file
            ' is rejected as an invalid licence.
            Try
                doc.Load(licensePath)
                doc = validator.getLicense(doc)
            Catch ex As Exception
                doc = Nothing
            End Try

            If Not IsNothing(doc) Then
                Dim settingsDoc As XmlDocument = New XmlDocument
                ' Settings.xml must already exist and contain Companyname and Email elements. It
                ' is saved before checkLicense runs, so the name and email are stored even if that
                ' check later fails.
                settingsDoc.Load(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\ALP\settings\Settings.xml")

                settingsDoc.GetElementsByTagName("Companyname").Item(0).InnerText = txtCompanyName.Text
                settingsDoc.GetElementsByTagName("Email").Item(0).InnerText = txtEmail.Text
                settingsDoc.Save(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\ALP\settings\Settings.xml")


                ' Only when this check on the file passes is the licence copied and the activation
                ' data written.
                If validator.checkLicense(licensePath) Then
                    Dim destina As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) & "\ALP\license\license.alpl"
                    ' Skips the copy when the user picked the already-installed licence, which
                    ' would otherwise copy the file onto itself.
                    If Not licensePath.Equals(destina) Then

                        Try
                            My.Computer.FileSystem.CopyFile(licensePath,
                                                        destina,
                                                        overwrite:=True)
                        Catch ex As Exception
                            ' A failed copy is reported, but activation still goes on to write
                            ' activation.xml.
                            frmMessagebox.showMessagebox(list("msgIOError"), list("msgIOErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                    End If

                    ' The licence must contain an ID element. PrintLimit is optional and defaults
                    ' to 5000.
                    Dim id As String = doc.GetElementsByTagName("ID").Item(0).InnerText
                    Dim flimits As XmlNodeList = doc.GetElementsByTagName("PrintLimit")
                    Dim flimit As Integer = 5000
                    If (flimits.Count > 0) Then
                        flimit = CType(flimits(0).InnerText, Integer)
                    End If

                    ' The same encryptor encrypts every value written into activation.xml.
                    Dim ecryptor As New StringEcryptor("ENCRYPTION_KEY_PLACEHOLDER")
                    Dim activationPath As String = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) & "\ALP\license\activation.xml"
                    ' An existing activation file is rewritten only when its LID differs from the
                    ' licence ID. In that case the stored ID is replaced, CFPL is reset to an
                    ' encrypted "0", and MFPL is set to the new limit, or appended when the
                    ' element is absent.
                    If File.Exists(activationPath) Then
                        Dim xvalidator As New XMLValidator
                        Dim xmlDoc As New XmlDocument
                        xmlDoc.Load(activationPath)
                        Dim activation As XmlElement = xmlDoc.GetElementsByTagName("ActivationData")(0)
                        Dim lid As XmlElement = activation.GetElementsByTagName("LID")(0)
                        If Not lid.InnerText.Equals(id) Then
                            lid.InnerText = ecryptor.EncryptData(id)
                            Dim cfpl As XmlElement = activation.GetElementsByTagName("CFPL")(0)
                            cfpl.InnerText = ecryptor.EncryptData("0")
                            Dim mfpls As XmlNodeList = activation.GetElementsByTagName("MFPL")
                            If mfpls.Count = 0 Then
                                Dim mfpl As XmlElement = xmlDoc.CreateElement("MFPL")
                                mfpl.InnerText = ecryptor.EncryptData(flimit)
                                activation.AppendChild(mfpl)
                            Else
                                Dim mfpl As XmlElement = mfpls(0)
                                mfpl.InnerText = ecryptor.EncryptData(flimit)
                            End If

                            xmlDoc.Save(activationPath)
                        End If
                    Else
                        ' With no activation file yet, a new one is built with an ActivationData
                        ' root holding LID, CFPL set to "0", and MFPL set to the limit.
                        Dim xmlDoc As New XmlDocument
                        Dim decl As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", Nothing, Nothing)
                        xmlDoc.AppendChild(decl)

                        Dim activation As XmlElement = xmlDoc.CreateElement("ActivationData")
                        Dim lid As XmlElement = xmlDoc.CreateElement("LID")
                        lid.InnerText = ecryptor.EncryptData(id)
                        activation.AppendChild(lid)

                        Dim cfpl As XmlElement = xmlDoc.CreateElement("CFPL")
                        cfpl.InnerText = ecryptor.EncryptData("0")
                        activation.AppendChild(cfpl)

                        Dim mfpl As XmlElement = xmlDoc.CreateElement("MFPL")
                        mfpl.InnerText = ecryptor.EncryptData(flimit)
                        activation.AppendChild(mfpl)

                        xmlDoc.AppendChild(activation)

                        xmlDoc.Save(activationPath)
                    End If

                    ' Activation is reported as successful and the form closes.
                    frmMessagebox.showMessagebox(list("msgCongratulations"), list("msgCongratulationsTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Close()
                Else
                    'Instruct the user that the license file is invalid or corrupted.
                    frmMessagebox.showMessagebox(list("msgInvalidUser"), list("msgInvalidUserTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else
                'Instruct the user that the license file is invalid or corrupted. 
                frmMessagebox.showMessagebox(list("msgInvalidLicenseFile"), list("msgInvalidLicenseFileTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Closes without saving anything. Settings and activation data are only written by the
    ''' Activate button.
    ''' </summary>
    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub frmActivate_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' Draws a solid black border around the client area of the form.
        System.Windows.Forms.ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, Color.Black, System.Windows.Forms.ButtonBorderStyle.Solid)
    End Sub
End Class
