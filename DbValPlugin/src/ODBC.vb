''' <summary>
''' Lets the user pick one of the driver manager's ODBC data sources and give a user name and password.
''' ConnectionString is then "DSN=...;UID=...;PWD=...".
''' </summary>
Friend Class ODBC
   Inherits Form

   ''' <summary>
   ''' These constants take the values the ODBC standard gives these names, and DataSourceNames
   ''' passes them to the driver manager's entry points declared below.
   ''' </summary>
   Private Const SQL_HANDLE_ENV As Short = 1
   Private Const SQL_ATTR_ODBC_VERSION As Integer = 200
   Private Const SQL_OV_ODBC3 As Integer = 3
   Private Const SQL_FETCH_NEXT As Short = 1
   Private Const SQL_FETCH_FIRST As Short = 2
   Private Const SQL_NO_DATA As Short = 100

   Private Declare Function SQLAllocHandle Lib "odbc32.dll" (ByVal handleType As Short, ByVal inputHandle As IntPtr, ByRef outputHandle As IntPtr) As Short
   Private Declare Function SQLSetEnvAttr Lib "odbc32.dll" (ByVal environment As IntPtr, ByVal attribute As Integer, ByVal value As IntPtr, ByVal length As Integer) As Short
   ''' <summary>
   ''' Declared Ansi, so each StringBuilder is marshalled as a single-byte buffer. nameMax and
   ''' descriptionMax give its capacity, and the lengths written come back through the ByRef shorts.
   ''' </summary>
   Private Declare Ansi Function SQLDataSources Lib "odbc32.dll" (ByVal environment As IntPtr, ByVal direction As Short, ByVal name As StringBuilder, ByVal nameMax As Short, ByRef nameLength As Short, ByVal description As StringBuilder, ByVal descriptionMax As Short, ByRef descriptionLength As Short) As Short
   Private Declare Function SQLFreeHandle Lib "odbc32.dll" (ByVal handleType As Short, ByVal handle As IntPtr) As Short

   ''' <summary>
   ''' Sorted, so the names show alphabetically whatever order the driver manager lists them in.
   ''' </summary>
   Private WithEvents lstDataSources As New ListBox With {.Location = New Point(12, 30), .Size = New Size(336, 120), .Sorted = True}
   Private txtUserName As New TextBox With {.Location = New Point(120, 162), .Size = New Size(228, 20)}
   Private txtPassword As New TextBox With {.Location = New Point(120, 192), .Size = New Size(228, 20), .UseSystemPasswordChar = True}
   ''' <summary>
   ''' Starts disabled, so the dialog can't close with OK before a data source is chosen;
   ''' lstDataSources_SelectedIndexChanged turns it on and off with the selection.
   ''' </summary>
   Private cmdOK As New Button With {.Text = My.Resources.strOK, .Location = New Point(192, 228), .Size = New Size(75, 25), .DialogResult = DialogResult.OK, .Enabled = False}

   ''' <summary>
   ''' Lists the data sources; throws OdbcEnvironmentException or OdbcFailedException when the driver manager
   ''' can't list them.
   ''' </summary>
   Public Sub New()
      Text = My.Resources.strSelectDataSource
      FormBorderStyle = FormBorderStyle.FixedDialog
      MaximizeBox = False
      MinimizeBox = False
      ShowInTaskbar = False
      StartPosition = FormStartPosition.CenterParent
      ClientSize = New Size(360, 265)
      Dim cmdCancel As New Button With {.Text = My.Resources.strCancel, .Location = New Point(273, 228), .Size = New Size(75, 25), .DialogResult = DialogResult.Cancel}
      Controls.AddRange(New Control() {New Label With {.Text = My.Resources.strDataSourceName, .Location = New Point(12, 9), .AutoSize = True}, lstDataSources,
                                       New Label With {.Text = My.Resources.strUserName, .Location = New Point(12, 165), .AutoSize = True}, txtUserName,
                                       New Label With {.Text = My.Resources.strPassword, .Location = New Point(12, 195), .AutoSize = True}, txtPassword, cmdOK, cmdCancel})
      AcceptButton = cmdOK
      CancelButton = cmdCancel
      ' The listing runs inside the constructor, so a driver-manager failure comes out of New as
      ' an exception and no dialog is shown.
      lstDataSources.Items.AddRange(DataSourceNames().ToArray())
   End Sub

   Public ReadOnly Property ConnectionString() As String
      Get
         ' With no selection the DSN part is empty, since String.Format writes Nothing as an empty
         ' string; the OK button's state keeps that from happening on an OK close.
         Return String.Format("DSN={0};UID={1};PWD={2}", lstDataSources.SelectedItem, txtUserName.Text, txtPassword.Text)
      End Get
   End Property

   Private Sub lstDataSources_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstDataSources.SelectedIndexChanged
      cmdOK.Enabled = lstDataSources.SelectedIndex >= 0
   End Sub

   Private Shared Function DataSourceNames() As List(Of String)
      Dim environment As IntPtr
      ' Return codes 0 and 1 are success and success with information, and anything above 1 is a
      ' failure. The version attribute is set right after allocation, before any listing call.
      If SQLAllocHandle(SQL_HANDLE_ENV, IntPtr.Zero, environment) > 1 OrElse SQLSetEnvAttr(environment, SQL_ATTR_ODBC_VERSION, New IntPtr(SQL_OV_ODBC3), 0) > 1 Then
         Throw New OdbcEnvironmentException()
      End If
      Try
         Dim names As New List(Of String)
         Dim name As New StringBuilder(256), description As New StringBuilder(256)
         Dim nameLength, descriptionLength As Short
         ' The first call starts the enumeration at the first data source. Later calls fetch the
         ' next one into the same buffers, each call overwriting the last name.
         Dim ret As Short = SQLDataSources(environment, SQL_FETCH_FIRST, name, 256, nameLength, description, 256, descriptionLength)
         While ret <= 1
            names.Add(name.ToString())
            ret = SQLDataSources(environment, SQL_FETCH_NEXT, name, 256, nameLength, description, 256, descriptionLength)
         End While
         ' The loop ends on any code above 1, and only SQL_NO_DATA means the list ran out. With no
         ' data sources at all, the first call returns SQL_NO_DATA and an empty list comes back.
         If ret <> SQL_NO_DATA Then Throw New OdbcFailedException()
         Return names
      Finally
         ' Runs both on success and when either exception above is thrown inside the Try.
         SQLFreeHandle(SQL_HANDLE_ENV, environment)
      End Try
   End Function
End Class
