''' <summary>
''' Shows the current license status in a dialog the user drags by its title label. On load it reads
''' the license file from the Documents folder and passes it through a LicenseValidator. It then
''' fills the info box with localized text: the piracy message if the file can't be read, the
''' not-valid message if the check fails, and otherwise the licensee, edition and print counter.
''' Mouse-down on the title starts a timer that moves the form on each tick until mouse-up stops it.
''' Paint draws a black border.
''' </summary>
Public Class frmLicense
    Dim oloc As New Point(0, 0)
    Dim ocur As New Point(Cursor.Position)
    Dim util As New Utilities

    ''' <summary>
    ''' Snapshots the form and cursor positions so the next tick moves the form only by the cursor's
    ''' motion since this call.
    ''' </summary>
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub

    Private Sub pnlBar_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveTmr.Tick
        ' For example, a form at (100,100) with the cursor moving from (150,110) to (160,115) goes
        ' to (110,105).
        Me.Location = oloc - ocur + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub frmLicense_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Messages are looked up by key; a key that isn't present yields Nothing, which adds no
        ' text when concatenated.
        Dim words As Hashtable = util.ReadLanguagesWithNames("frmLicense")

        Dim lblLic As New XML.XmlDocument
        Dim Validator As New LicenseValidator

        ' The result replaces the loaded document; Nothing, also for a missing or unreadable file,
        ' leads to the msgPiracy text below.
        Try
            lblLic.Load(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\license\license.alpl")
            lblLic = Validator.getLicense(lblLic)
        Catch ex As Exception
            lblLic = Nothing
        End Try


        If Not IsNothing(lblLic) Then 'check if license XML exists
            ' Asked of the same validator instance that processed the loaded document.
            Dim isValid As Boolean = Validator.checkLicense
            If Not isValid Then 'when license invalid
                txtInfo.Text = words.Item("msgNotValid")
            Else
                Dim companyname As String = lblLic.GetElementsByTagName("Companyname")(0).InnerText
                Dim email As String = lblLic.GetElementsByTagName("Email")(0).InnerText
                Dim licversion As String = lblLic.GetElementsByTagName("Version")(0).InnerText

                txtInfo.Text = words.Item("msgValid") & companyname & ", " & email & "." & vbNewLine

                ' A version not listed here adds no edition line.
                Select Case licversion
                    Case "256160813" 'Standard version
                        txtInfo.Text += words.Item("msgStandard")
                    Case "903785446" 'Plus version
                        txtInfo.Text += words.Item("msgPlus")
                    Case "165428918" 'Master version
                        txtInfo.Text += words.Item("msgMaster")
                End Select


                Dim activationXMLPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\license\activation.xml"

                If IO.File.Exists(activationXMLPath) Then
                    Dim activationXML As New XML.XmlDocument
                    activationXML.Load(activationXMLPath)

                    Dim activationData = CType(activationXML.GetElementsByTagName("ActivationData")(0), XML.XmlElement)
                    Dim tagCFPL = CType(activationXML.GetElementsByTagName("CFPL")(0), XML.XmlElement)
                    Dim enc As StringEcryptor = New StringEcryptor("ENCRYPTION_KEY_PLACEHOLDER")
                    ' Used as the limit when the activation file has no MFPL element.
                    Dim maxPrints As Integer = 5000

                    Dim tagMaxPrints As XML.XmlNodeList = activationXML.GetElementsByTagName("MFPL")

                    If tagMaxPrints.Count > 0 Then
                        maxPrints = enc.DecryptData(tagMaxPrints(0).InnerText)
                    End If

                    ' Appends the decrypted used count over the limit, for example "Prints:
                    ' 120/5000".
                    txtInfo.Text += vbNewLine + vbNewLine & "Prints: " & enc.DecryptData(tagCFPL.InnerText) & "/" & maxPrints
                Else
                    txtInfo.Text += vbNewLine + vbNewLine & "Couldn't load valid activation details for the current license file, your print tasks will be denied. Please contact Ixmevik or try reactivating with your current license file."

                End If
            End If
        Else
            txtInfo.Text = words.Item("msgPiracy")
        End If
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Close()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Close()
    End Sub

    ''' <summary>
    ''' Draws a one-pixel black outline around the client area on every repaint.
    ''' </summary>
    Private Sub frmLicense_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle,
                                Color.Black, ButtonBorderStyle.Solid)
    End Sub
End Class
