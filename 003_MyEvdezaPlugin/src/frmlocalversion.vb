Imports System.Threading
Imports System.Globalization
Imports System.Windows.Forms

Public Class frmlocalversion
    Private htmldoc As HtmlDocument

    ''' <summary>
    ''' Localizes the form as it loads, using the global cultureinfo name.
    ''' </summary>
    Private Sub frmlocalversion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCultureInfo(cultureinfo)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Yes stores 1 in the shared filestatus and disposes the form, while No below stores 0 and
        ' closes it, so filestatus carries the answer after the form is gone.
        filestatus = 1
        Me.Dispose()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        filestatus = 0
        Me.Close()
    End Sub


    Private Sub SetCultureInfo(ByVal culture As String)
        Dim newCulture As CultureInfo = New CultureInfo(culture)
        ' Both thread cultures are set before the resource strings are read, so the label and
        ' buttons get the text for that culture.
        Thread.CurrentThread.CurrentCulture = newCulture
        Thread.CurrentThread.CurrentUICulture = newCulture

        Label1.Text = My.Resources.commonresource.frmlocal_msg
        Button1.Text = My.Resources.commonresource.frmlocal_yes
        Button2.Text = My.Resources.commonresource.frmlocal_no

        ' Every culture other than en-US switches the three controls to 8-point Arial Narrow.
        If cultureinfo <> "en-US" Then
            Label1.Font = New Font("Arial Narrow", 8, FontStyle.Regular, GraphicsUnit.Point, 0)
            Button1.Font = New Font("Arial Narrow", 8, FontStyle.Regular, GraphicsUnit.Point, 0)
            Button2.Font = New Font("Arial Narrow", 8, FontStyle.Regular, GraphicsUnit.Point, 0)
        End If

    End Sub

End Class
