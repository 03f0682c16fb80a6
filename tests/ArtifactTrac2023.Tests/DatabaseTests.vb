''' <summary>
''' Checks DBManager end to end on a fresh database: an artifact whose title and artist hold
''' apostrophes is added, then a tag cross-reference and a location are inserted, and each lookup is
''' checked against them.
''' </summary>
Public Class DatabaseTests

    <Fact>
    Public Sub SchemaRunsTheProgramsSql()
        TestEnvironment.Prepare()
        TestEnvironment.NewDatabase()
        TestEnvironment.AddArtifact("1990.12", "It's a Title", "O'Keeffe")
        Dim Db As DBManager = DBManager.GetInstance
        Db.OpenDatabase()
        Assert.True(Db.IsOpen)

        Assert.True(Db.InsertXRef("1990.12", "E004015000A1B2C3"))
        ' The tag is stored in upper case but found here in lower case, so this lookup must ignore
        ' case.
        Assert.Equal("1990.12", Db.getXRefByRFID("e004015000a1b2c3").Single.AccessionNumber)
        Assert.Equal("E004015000A1B2C3", Db.getXRefByAccession("1990.12").Single.RFIDTag)
        ' An unknown tag gives Nothing, not an empty list.
        Assert.Null(Db.getXRefByRFID("E004015000FFFFFF"))

        Dim Move As New Artifact("1990.12") With {.Location = "VAULT 3", .LocationArea = "Gallery", .Identity = "123", .Title = "It's a Title", .Artist = "O'Keeffe"}
        Assert.True(Db.InsertLocation(Move, False))

        Dim Found As Artifact = Db.getArtifactInfo("1990.12").Single
        Assert.Equal("VAULT 3", Found.Location)
        Assert.Equal("It's a Title", Found.Title)
        ' InsertLocation stamps the move with the current date, not a date from the Artifact.
        Assert.Equal(Date.Today, Found.LocationDate.Date)

        Dim ByTag As Artifact = Db.getArtifactInfobyRFID("E004015000A1B2C3")
        Assert.Equal({"VAULT 3", "Gallery", "It's a Title", "O'Keeffe", "123"}, {ByTag.Location, ByTag.LocationArea, ByTag.Title, ByTag.Artist, ByTag.Identity})

        ' The location is looked up in lower case after being stored as "VAULT 3", and the result
        ' carries the tag linked earlier.
        Dim Items As List(Of Artifact) = Db.getItemsbyLocation("vault 3")
        Assert.Equal("1990.12", Items.Single.AccessionNumber)
        Assert.Equal("E004015000A1B2C3", Items.Single.RFID)
    End Sub

End Class
