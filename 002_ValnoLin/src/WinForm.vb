' Defines a startup form that runs protection checks through Copym when it loads and calls
' Apps.NoLicense whenever one fails. The form's button closes it and calls Apps.NoLicense2. Main
' runs the form as the application's message loop. The nested PropertyStructures class groups
' settings records that all share the fields vlkIsAutoCut, vlkPrejezd, vlkAutocutPole and
' vlkIsReversed.
Imports System.Text

Partial Public Class WinForm

    ''' <summary>
    ''' The four records differ only in their first field, which is an Integer, a String, a
    ''' DataTable or a Double.
    ''' </summary>
    Private Class PropertyStructures
#Region "Geotools2"
        Friend Structure Geotools2_Properties
            Public vlkText As Integer
            Public vlkIsAutoCut As Boolean
            Public vlkPrejezd As Integer
            Public vlkAutocutPole As Integer
            Public vlkIsReversed As Boolean
        End Structure
#End Region

        Public Structure NactitPol_Properties
            Public vlkCesta As String
            Public vlkIsAutoCut As Boolean
            Public vlkPrejezd As Integer
            Public vlkAutocutPole As Integer
            Public vlkIsReversed As Boolean
        End Structure

        Friend Structure SerazeniTabulky_Properties
            Public vlkTabulka As DataTable
            Public vlkIsAutoCut As Boolean
            Public vlkPrejezd As Integer
            Public vlkAutocutPole As Integer
            Public vlkIsReversed As Boolean
        End Structure
        Friend Structure PribylyInfoderPvT_Properties
            Public vlkDeltaZ As Double
            Public vlkIsAutoCut As Boolean
            Public vlkPrejezd As Integer
            Public vlkAutocutPole As Integer
            Public vlkIsReversed As Boolean
        End Structure
    End Class

    Private Const mPass As String = "OQ"


#Region " Windows Form Designer "
    Public Sub New()
        InitializeComponent()
    End Sub

    <STAThread()> _
    Private Shared Sub Main()
        System.Windows.Forms.Application.Run(New WinForm)
    End Sub

    ''' <summary>
    ''' Each Copym call returns 0 on success. Any other code is shown with its text from
    ''' Copym.ErrorText before Apps.NoLicense is called, and only the last check returns explicitly.
    ''' </summary>
    Private Sub WinForm_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        'ochrana
        Dim cmReturnValue As Integer
        cmReturnValue = Copym.CM_CheckProtection(1)
        If cmReturnValue <> 0 Then
            MessageBox.Show(Copym.ErrorText(cmReturnValue), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Apps.NoLicense()
        End If

        Dim sb As New StringBuilder
        ' Capacity sizes the buffer that CM_GetDid fills. The identifier read into it must equal
        ' the literal below exactly.
        sb.Capacity = 7

        cmReturnValue = Copym.CM_GetDid(sb)
        If cmReturnValue <> 0 Then
            MessageBox.Show(Copym.ErrorText(cmReturnValue), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Apps.NoLicense()
        End If

        ' On a mismatch, the value actually read is formatted into resource bov so the user sees
        ' it.
        If sb.ToString() <> "NI300C" Then
            MessageBox.Show(String.Format(My.Resources.bov, sb), My.Resources.box, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Apps.NoLicense()
        End If

        Dim s2 As New StringBuilder
        s2.Capacity = 30

        cmReturnValue = Copym.CM_GetProductKeyA(s2)
        If cmReturnValue <> 0 Then
            MessageBox.Show(Copym.ErrorText(cmReturnValue), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Apps.NoLicense()
            Return
        End If

    End Sub

    ''' <summary>
    ''' The form is closed before Apps.NoLicense2 runs.
    ''' </summary>
    Private Sub button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
        Apps.NoLicense2()
    End Sub

    Private Sub richTextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
#End Region

End Class
