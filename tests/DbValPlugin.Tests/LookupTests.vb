''' <summary>
''' The database lookup library (010) as the plug-in calls it: the checksum refusal, result caching and remote
''' lookups through the central site's ACI service.
''' </summary>
<Xunit.Collection("Validation host")>
Public Class LookupTests
   ''' <summary>
   ''' Returns the text of the one Column element named city in a lookup result; Single throws if
   ''' there is none or more than one.
   ''' </summary>
   Private Shared Function City(ByVal strResult As String) As String
      Return XElement.Parse(strResult).Descendants("Column").Single(Function(c) c.Attribute("Name").Value = "city").Value
   End Function

   <Fact>
   Public Sub LookupRefusesACallBeforeInitAndAlteredSettings()
      Dim oLookup As New DBLookupMgr()
      Dim strStorage As String = Storage("CustomerId", "id")
      ' A lookup before Init throws instead of querying.
      Assert.Equal("The database lookup was called before it was initialized.", Assert.Throws(Of DBLookupException)(Function() oLookup.Lookup(strStorage, "1001")).Message)
      oLookup.Init(False)
      Assert.Equal("Berlin", City(oLookup.Lookup(strStorage, "1001")))
      ' Turning a quoted 1 into a quoted 0 keeps the settings valid XML but changes their content,
      ' so only the checksum can refuse them.
      Assert.Equal("The database validation settings have been altered (checksum error).",
                   Assert.Throws(Of DBLookupException)(Function() oLookup.Lookup(strStorage.Replace("""1""", """0"""), "1001")).Message)
   End Sub

   <Fact>
   Public Sub CachedResultsAreServedInsteadOfTheDatabaseUntilTheyExpire()
      Dim strCache As String = "WorkstationCacheEnabled=""1"" WorkstationCacheResults=""10"" WorkstationCacheUserDefinedTimeout=""1"" WorkstationCacheTimeout="""
      Dim strCached As String = Storage("CustomerId", "id", strCache & "60""")
      ' The same settings with a cache timeout of 60 and of 0; with 0, a cached result is stale by
      ' the next lookup.
      Dim strExpired As String = Storage("CustomerId", "id", strCache & "0""")
      Dim oLookup As New DBLookupMgr()
      oLookup.Init(False)
      Using oConnection As New OdbcConnection("DSN=lookupdb;UID=dbval;PWD=dbval")
         oConnection.Open()
         Dim oUpdate As New OdbcCommand("UPDATE customers SET city = ? WHERE id = 1002", oConnection)
         Try
            Assert.Equal("Hamburg", City(oLookup.Lookup(strCached, "1002")))
            Assert.Equal("Hamburg", City(oLookup.Lookup(strExpired, "1002")))
            oUpdate.Parameters.AddWithValue("city", "Bremen")
            oUpdate.ExecuteNonQuery()
            ' After the update, the settings with the 60 timeout still return the old city while
            ' those with the 0 timeout see the new one, which shows the first value came from the
            ' cache.
            Assert.Equal("Hamburg", City(oLookup.Lookup(strCached, "1002")))
            Assert.Equal("Bremen", City(oLookup.Lookup(strExpired, "1002")))
         Finally
            ' Restores the row, so other tests that read this customer see its original city.
            oUpdate.Parameters.Clear()
            oUpdate.Parameters.AddWithValue("city", "Hamburg")
            oUpdate.ExecuteNonQuery()
         End Try
      End Using
   End Sub

   <Fact>
   Public Sub RemoteLookupsGoThroughTheCentralSite()
      Dim strStorage As String = Storage("CustomerId", "id", "", "ConnectRemotely=""1""")
      Using New ACIService.CentralSite("http://localhost:19650/ACI/")
         Dim oLookup As New DBLookupMgr()
         oLookup.Init(False)
         Assert.Equal("Munich", City(oLookup.Lookup(strStorage, "1003")))
      End Using
      Dim oOffline As New DBLookupMgr()
      oOffline.Init(False)
      ' With the central site gone, the remote settings fail with a WebException and do not fall
      ' back to the local database.
      Assert.Throws(Of WebException)(Function() oOffline.Lookup(strStorage, "1003"))
   End Sub
End Class
