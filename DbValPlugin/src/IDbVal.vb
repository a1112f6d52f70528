''' <summary>
''' A table or column, listed by name in the settings dialog.
''' </summary>
Friend Interface IDbVal
    ReadOnly Property Name() As String
End Interface

Partial Friend Class DbValColumn
    Private ReadOnly Property IDbVal_Name() As String Implements IDbVal.Name
        Get
            Return Name
        End Get
    End Property
End Class

Partial Friend Class DbValTable
    Private ReadOnly Property IDbVal_Name() As String Implements IDbVal.Name
        Get
            Return Name
        End Get
    End Property
End Class
