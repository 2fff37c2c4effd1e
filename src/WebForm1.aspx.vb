Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

''' <summary>
''' Looks up an author by full name and fills drpTitles with that author's books.
''' </summary>
Public Class WebForm1
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim configurationAppSettings As System.Configuration.AppSettingsReader = New System.Configuration.AppSettingsReader
        Me.SqlConnection1 = New System.Data.SqlClient.SqlConnection
        '
        'SqlConnection1
        '
        Me.SqlConnection1.ConnectionString = CType(configurationAppSettings.GetValue("SqlConnection1.ConnectionString", GetType(System.String)), String)

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        SqlConnection1.Close() 'Unload runs even when the lookup failed part way, so the connection is not left open.
    End Sub

    Private Sub butLookUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butLookUp.Click
        ' MAX returns a single id even when several authors share the name, and NULL when none
        ' match.
        Dim SqlCommand1 As New SqlCommand("SELECT MAX(au_id) FROM authors WHERE au_lname=@LastName AND au_fname=@FirstName", SqlConnection1)
        ' The name values are sent as parameters, not joined into the SQL text.
        SqlCommand1.Parameters.Add(New SqlParameter("@LastName", txtLastName.Text))
        SqlCommand1.Parameters.Add(New SqlParameter("@FirstName", txtFirstName.Text))
        Dim SqlCommand2 As New SqlCommand("", SqlConnection1)
        Dim SqlReader As SqlDataReader
        SqlConnection1.Open()  'Open the connection so we can use it.
        Dim AuthorId As String = SqlCommand1.ExecuteScalar().ToString() 'Use ExecuteScalar to get the Id for the specified author
        SqlCommand1.CommandText = "SELECT * FROM titleauthor WHERE au_id=@AuthorId" 'Find all book title ids, for the authors' id.
        ' Clear the name parameters so that the command carries only @AuthorId.
        SqlCommand1.Parameters.Clear()
        SqlCommand1.Parameters.Add(New SqlParameter("@AuthorId", AuthorId))
        SqlReader = SqlCommand1.ExecuteReader() 'Use the sqlreader 
        Dim li As ListItem
        drpTitles.Items.Clear() 'The list keeps its items across postbacks; show only this author's books.
        While SqlReader.Read()
            'We want to create a new item for the dropdownlist drpTitles. We'll put the title id
            'into the value property of the item, but the title in as the text piece of data.
            li = New ListItem
            ' Column 1 must hold the title id used below, so SELECT * depends on the table's
            ' column order.
            li.Value = SqlReader.GetString(1)
            drpTitles.Items.Add(li)
        End While
        ' The reader has to be closed before SqlCommand2 runs on the same connection.
        SqlReader.Close()  'No need for the sqlreader anymore, close it.

        'We now need to add the title to the item. We can do this with a foreach loop.
        For Each li In drpTitles.Items
            SqlCommand2.CommandText = "Select MAX(title) FROM titles WHERE title_id=@TitleId"
            SqlCommand2.Parameters.Clear()
            SqlCommand2.Parameters.Add(New SqlParameter("@TitleId", li.Value))
            ' This fills in the text of each item, which the loop above left empty.
            li.Text = SqlCommand2.ExecuteScalar()
        Next
        SqlConnection1.Close()  'Close the connection, no need for it now.
    End Sub

    Protected WithEvents txtFirstName As System.Web.UI.WebControls.TextBox
    Protected WithEvents drpTitles As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtLastName As System.Web.UI.WebControls.TextBox
    Protected WithEvents SqlConnection1 As System.Data.SqlClient.SqlConnection
    Protected WithEvents butLookUp As System.Web.UI.WebControls.Button
    Protected WithEvents vldSummary As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents vldFirstName As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vldLastName As System.Web.UI.WebControls.RequiredFieldValidator

End Class
