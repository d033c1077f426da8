Imports System.Windows.Forms
Imports System.Linq
Imports Misario.Updates

Namespace Support

    ''' <summary>Lock expiry, which decides whether a lock of another computer may be taken over.</summary>
    <Collection("Updates")>
    Public Class LockTests

        Public Sub New(fixture As Updates.UpdatesFixture)
        End Sub

        <Fact>
        Public Sub LockExpiresOnlyAfterItsLifetime()
            Dim held As New Lock("held", 30) With {.Date = Now.AddMinutes(-29)}
            Dim stale As New Lock("stale", 30) With {.Date = Now.AddMinutes(-31)}
            Assert.False(held.IsExpired)
            Assert.True(stale.IsExpired)
            ' No lifetime of its own: the INI's LockLifetimeMinutes (6 hours by default) applies.
            Assert.False(New Lock("ini") With {.Date = Now.AddMinutes(-300)}.IsExpired)
            Assert.True(New Lock("ini") With {.Date = Now.AddMinutes(-361)}.IsExpired)
        End Sub

        <Fact>
        Public Sub AnotherComputersLockIsTakenOverOnlyOnceExpired()
            Dim other As New Lock("support-test", 30) With {.ComputerName = "OTHERPC", .Date = Now.AddMinutes(-10)}
            Assert.True(other.Save())
            Try
                Assert.False(Locks.SetLock("support-test"))
                Assert.False(Locks.ReleaseLock("support-test"))

                other.Date = Now.AddMinutes(-31)
                Assert.True(other.Save())
                Dim all As New Locks
                Assert.True(all.Load())
                Assert.True(all.Find(Function(l) l.ID = "support-test").IsExpired)

                Assert.True(Locks.SetLock("support-test"))
                Dim mine As New Lock
                Assert.True(mine.LoadByID("support-test"))
                Assert.True(mine.IsMyLock)
                Assert.True(Locks.ReleaseLock("support-test"))
                Assert.False(File.Exists(Locks.GetLockFileNameByID("support-test")))
            Finally
                other.Delete()
            End Try
        End Sub

    End Class

    ''' <summary>The scheduler's ETA text and the object browser's tree, both shown by the support window.</summary>
    <Collection("WinForms")>
    Public Class SupportViewTests

        <Fact>
        Public Sub TimeStringOmitsZeroParts()
            Assert.Equal("1d, 1h, 1m, 1s", ctlScheduler.GetTimeString(90061))
            Assert.Equal("1h", ctlScheduler.GetTimeString(3600))
            Assert.Equal("2d, 5s", ctlScheduler.GetTimeString(2 * 86400 + 5))
            Assert.Equal("0s", ctlScheduler.GetTimeString(0))
            Assert.Equal("4m, 59s", ctlScheduler.GetTimeDiffString(New Date(2026, 1, 1, 10, 0, 0), New Date(2026, 1, 1, 10, 4, 59)))
        End Sub

        Private Shared Function Texts(ByVal nodes As TreeNodeCollection) As String()
            Return nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
        End Function

        <Fact>
        Public Sub ObjectBrowserListsItemsThenSortedPropertiesAndExpandsOnDemand()
            Using browser As New ctlObjectBrowser
                browser.CreateControl()
                Dim tree As TreeView = browser.Controls.Find("tvObject", True).OfType(Of TreeView)().Single()
                Dim data As New List(Of Object) From {5, Nothing, New List(Of String) From {"a"}}
                browser.ShowObject(data)

                Dim root As TreeNode = tree.Nodes.Cast(Of TreeNode)().Single()
                Assert.Equal("List`1 : List(Of Object)", root.Text)
                ' Enumerated items first, in order; then the properties sorted by text, the
                ' indexed Item property left out.
                Assert.Equal({"[0] {5}", "[1] {(null)}", "[2] {System.Collections.Generic.List`1[System.String]}",
                              "Capacity : Int32 {4}", "Count : Int32 {3}"}, Texts(root.Nodes))

                ' A value of Nothing cannot be expanded; other nodes load their children when first
                ' expanded.
                Assert.Equal(0, root.Nodes(1).Nodes.Count)
                Dim inner As TreeNode = root.Nodes(2)
                Assert.Equal({"(null)"}, Texts(inner.Nodes))
                inner.Expand()
                Assert.Equal({"[0] {a}", "Capacity : Int32 {4}", "Count : Int32 {1}"}, Texts(inner.Nodes))
            End Using
        End Sub

    End Class

End Namespace
