Imports System.ComponentModel
Imports System.Text
Imports Misario.Utility.Crypto
Imports Misario.Utility.Data
Imports Misario.Utility.IdleTasks
Imports Misario.Utility.Net
Imports Misario.Utility.Net.Smtp
Imports Misario.Utility.PKCS7

' One test for each job of 004 that the program itself does not call.
Public Class LibraryTests

    <Fact>
    Public Sub CompressionRoundTrips()
        Dim data As Byte() = Encoding.UTF8.GetBytes(New String("a"c, 5000))
        Dim packed As Byte() = DataCompression.Compress(data)
        Assert.True(packed.Length < 200)
        Assert.Equal(data, DataCompression.Decompress(packed))
    End Sub

    <Fact>
    Public Sub EmailModelHoldsAddressesAndAttachments()
        Dim mail As New Email
        mail.To.AddNew().Address = "ops@example.com"
        mail.To.Add(New EmailAddress("dev@example.com", "Dev"))
        mail.Attachments.AddNew()
        mail.Subject = "Update"
        Assert.Equal(2, mail.To.Count)
        Assert.Equal(1, mail.Attachments.Count)
        Assert.Equal(0, mail.CC.Count)
    End Sub

    <Fact>
    Public Sub AppOptionsSaveAndLoad()
        Dim sID As String = Guid.NewGuid.ToString
        Dim opts As New AppOptions
        opts.Add("Width", 640)
        opts.Add("Title", "Main")
        Assert.True(opts.Save(sID))
        Dim loaded As New AppOptions
        loaded.Load(sID)
        Assert.Equal(2, loaded.Count)
        Assert.Equal(640, loaded("Width").ValueInt32)
        Assert.Equal("Main", loaded("Title").ValueStr)
        Dim sFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), System.Windows.Forms.Application.CompanyName, System.Windows.Forms.Application.ProductName, sID.Replace("-", "") & ".xml")
        File.Delete(sFile)
    End Sub

    <Fact>
    Public Sub RegistrySettingsSaveReadAndDelete()
        Dim sKey As String = "UtilityTest" & Guid.NewGuid.ToString("N")
        Registry.SaveSetting(sKey, "on")
        Assert.Equal("on", Registry.GetSetting(sKey, "off"))
        Registry.DeleteSetting(sKey)
        Assert.Equal("off", Registry.GetSetting(sKey, "off"))
    End Sub

    Private Class CountingIdleTask
        Inherits IdleTask
        Public Runs As Integer
        Public Sub New()
            MyBase.New("count")
        End Sub
        Protected Overrides Sub OnExecute()
            Runs += 1
            If Runs = 2 Then Throw New InvalidOperationException("second run")
        End Sub
    End Class

    <Fact>
    Public Sub IdleTaskRunsCancelsAndCollectsExceptions()
        Dim task As New CountingIdleTask
        Dim cancelled As Boolean
        AddHandler task.ExecuteCancelled, Sub(s, e) cancelled = True
        task.Execute()
        task.Execute()
        Assert.Equal(2, task.Runs)
        Assert.Equal("second run", task.Results.Exceptions.Single.Message)
        AddHandler task.Executing, Sub(s As Object, e As CancelEventArgs) e.Cancel = True
        task.Execute()
        Assert.Equal(2, task.Runs)
        Assert.True(cancelled)
    End Sub

    Public Class Person
        Public Property ID As Integer
        Public Property Name As String
    End Class

    Private Class People
        Inherits SortableCollectionBase(Of Person)
        Public Overrides Function Add(p As Person, Optional sKey As String = "") As Person
            mCol.Add(p, CStr(p.ID))
            Return p
        End Function
    End Class

    <Fact>
    Public Sub SortableCollectionSortsByAProperty()
        Dim col As New People
        col.Add(New Person With {.ID = 1, .Name = "Carol"})
        col.Add(New Person With {.ID = 2, .Name = "Alice"})
        col.Add(New Person With {.ID = 3, .Name = "Bob"})
        Assert.True(col.Sort("Name", GetType(Person)))
        Assert.Equal({"Alice", "Bob", "Carol"}, col.ToArray.Select(Function(p) p.Name))
        Assert.Equal("Carol", col("1").Name)
        col.Sort("ID", GetType(Person), People.enumSortOrder.Descending)
        Assert.Equal({3, 2, 1}, col.ToArray.Select(Function(p) p.ID))
    End Sub

    Public Class Versions
        Inherits SerializableDictionaryBase(Of String, Integer)
    End Class

    Public Class Product
        Public Name As String
        Public Versions As New Versions
    End Class

    <Fact>
    Public Sub SerializableDictionaryAndClassSerializationRoundTrip()
        Dim p As New Product With {.Name = "Ortho"}
        p.Versions.Add("client", 7)
        p.Versions.Add("server", 9)
        Dim sXml As String = ClassSerialization.SerializeObjectToXmlString(p)
        Dim back As Product = ClassSerialization.DeserializeObjectFromXmlString(Of Product)(sXml)
        Assert.Equal("Ortho", back.Name)
        Assert.Equal(2, back.Versions.Count)
        Assert.Equal(9, back.Versions("server"))
        Dim accented As New Product With {.Name = "Caf" & ChrW(233)}
        Assert.Equal(accented.Name, ClassSerialization.DeserializeObjectFromXmlString(Of Product)(ClassSerialization.SerializeObjectToXmlString(accented)).Name)
    End Sub

    Private Class Setting
        Inherits NameValueStringPair
        Public Sub New(k As String, v As String)
            MyBase.New(k, v)
        End Sub
    End Class

    <Fact>
    Public Sub NameValuePairRaisesValueChangedOnlyOnAChange()
        Dim s As New Setting("server", "a")
        Dim changes As Integer
        AddHandler s.ValueChanged, Sub(o, e) changes += 1
        s.Value = "a"
        s.Value = "b"
        Assert.Equal(1, changes)
        Assert.Equal("server,b", s.ToString)
    End Sub

    <Fact>
    Public Sub UNCPathKeepsALocalPathWithoutNetworkProvider()
        Dim sFile As String = Path.GetTempFileName
        Try
            Using unc As UNCPath = UNCPath.GetUNCPath(sFile)
                Assert.Equal(sFile, unc.UNCName)
                Assert.True(unc.IsFile)
                Assert.Equal(sFile, unc.File.FullName)
            End Using
        Finally
            File.Delete(sFile)
        End Try
    End Sub

    <Fact>
    Public Sub TimestampReplyStatusDecodes()
        ' PKIStatusInfo ::= SEQUENCE { status INTEGER, statusString SEQUENCE OF UTF8String }
        Dim der As Byte() = {&H30, &H9, &H2, &H1, &H2, &H30, &H4, &HC, &H2, &H6E, &H6F}
        Dim asn As New ASN1(der)
        Assert.Equal(2, asn.Nodes.Count)
        Assert.Equal(PKIStatus.rejection, CType(asn.Nodes(0).Value(0), PKIStatus))
        Assert.Equal("no", Encoding.UTF8.GetString(asn.Nodes(1).Nodes(0).Value))
        Assert.NotNull(New PKIStatusInfo(asn))
    End Sub
End Class
