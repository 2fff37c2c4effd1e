''' <summary>
''' Code-behind for the circle-area and word-sort demo page; both buttons write their output into
''' litResult.
''' </summary>
Public Class SystemClass
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub butCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCalculate.Click
        'In this sub, we want to take the rediues value entered
        'in the textbox txtRadius on the form and use the formula
        'area = Pi * r^2
        'To find the area of a circle. We want to display the
        'result.

        'First, we need to check that something was entered for the radius
        'in the textbox. If nothing was entered, the radius stays 0.
        Dim Radius As Double
        Dim Area As Double
        If txtRadius.Text <> "" AndAlso Not Double.TryParse(txtRadius.Text, Radius) Then 'Convert the text to a double (number)
            litResult.Text = "<h3>Results</h3><p>The radius must be a number."
            Exit Sub
        End If
        ' For example, a radius of 2 gives about 12.566.
        Area = Math.PI * Math.Pow(Radius, 2) 'Calculate the area, note: Math.PI and Math.Pow are part of the 'System' Namespace
        ShowResult(Area) 'Display the result by calling the ShowResult sub with a double.

    End Sub

    Private Sub butSort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butSort.Click
        Dim MyString As String

        MyString = txtSort.Text  '// Take the string entered in the textbox //
        ' Each single space is a separator, so two spaces in a row yield an empty entry; an empty
        ' box yields one empty entry.
        Dim strArray As String() = MyString.Split(New Char() {" "c}) '// Convert that string to an array by splitting it around the space character. //
        ' Empty entries sort first, so "pear  apple" comes back as " apple pear".
        System.Array.Sort(strArray) '// Sort the new array into alphabetical order. //
        ShowResult(String.Join(" ", strArray)) '// Finally, convert the new array back to a string and show the result. //
    End Sub

    ''' <summary>
    ''' The result holds the user's own text, so it is HTML-encoded before going into the literal.
    ''' </summary>
    Public Sub ShowResult(ByVal Result As String)
        litResult.Text = "<h3>Results</h3>"
        litResult.Text += "<p>Sorted string: <b>" & System.Web.HttpUtility.HtmlEncode(Result) & "</b>"
    End Sub
    ''' <summary>
    ''' Each ShowResult call replaces the text from the previous call.
    ''' </summary>
    Public Sub ShowResult(ByVal Result As Double)
        litResult.Text = "<h3>Results</h3>"
        litResult.Text += "<p>The circle's area is: <b>" & Result.ToString() & "</b>"
    End Sub

    Protected WithEvents litResult As System.Web.UI.WebControls.Literal
    Protected WithEvents txtRadius As System.Web.UI.WebControls.TextBox
    Protected WithEvents butCalculate As System.Web.UI.WebControls.Button
    Protected WithEvents txtSort As System.Web.UI.WebControls.TextBox
    Protected WithEvents butSort As System.Web.UI.WebControls.Button

End Class
