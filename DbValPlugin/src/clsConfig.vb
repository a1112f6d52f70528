''' <summary>
''' The installation's configuration (root element ACConfig), read from the configuration library.
''' </summary>
Friend Class clsConfig
   Public ReadOnly Property ConfigXml() As String
      Get
         Dim oConfig As Galtarix.ACConfiguration.IACConfig = New Galtarix.ACConfiguration.ACConfig()
         oConfig.Initialize("", "")
         Return oConfig.Read()
      End Get
   End Property
End Class
