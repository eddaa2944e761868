''' <summary>
''' Checks CLS_PERMISOS and CLS_PERMISOS_COLLECTION in memory, without a database. Copy must give a
''' separate object with the same subsystem and flags, and an index past 100 must throw. The
''' collection must find the first entry of a subsystem by number, keep list order through removals,
''' and treat a Nothing entry as no match.
''' </summary>
Public Class PermisosTests
    Private Shared Function Perm(Sistema As String, ParamArray Flags As Integer()) As CLS_PERMISOS
        Dim p As New CLS_PERMISOS() With {.Sistema = Sistema}
        For Each f As Integer In Flags
            p(f) = True
        Next
        Return p
    End Function

    <Fact>
    Public Sub CopyGivesEqualSeparateFlags()
        Dim original As CLS_PERMISOS = Perm("7", 0, 55, 100)
        Dim copy As CLS_PERMISOS = original.Copy()
        Assert.NotSame(original, copy)
        Assert.Equal("7", copy.Sistema)
        Assert.Equal({0, 55, 100}, Enumerable.Range(0, 101).Where(Function(i) copy(i)))
        copy(1) = True
        Assert.False(original(1))
        Assert.Throws(Of IndexOutOfRangeException)(Function() copy(101))
    End Sub

    <Fact>
    Public Sub CollectionFindsAddsRemovesAndCopies()
        Dim a As CLS_PERMISOS = Perm("3"), b As CLS_PERMISOS = Perm("7"), c As CLS_PERMISOS = Perm("7")
        Dim list As New CLS_PERMISOS_COLLECTION()
        list.Add(a) : list.Add(b) : list.Add(c)
        Assert.Equal(1, list.GetIndexByID_(7))
        Assert.Equal(-1, list.GetIndexByID_(9))
        Assert.Equal(2, list.IndexOf(c))
        Assert.Equal({a, b, c}, list.Cast(Of CLS_PERMISOS)())

        Dim target(3) As CLS_PERMISOS
        list.CopyTo(target, 1)
        Assert.Equal({Nothing, a, b, c}, target)
        ' Copying from slot 2 fits a and b but not c, and the slots already written stay changed,
        ' as the next assertion shows.
        Assert.Throws(Of IndexOutOfRangeException)(Sub() list.CopyTo(target, 2))
        Assert.Same(a, target(2))

        list.Remove(b)
        Assert.Equal(1, list.GetIndexByID_(7))
        Assert.Same(c, list(1))
        list.RemoveAt(0)
        Assert.Equal(-1, list.GetIndexByID_(3))
        Assert.Equal(1, list.Count)
        ' An empty entry that cannot be read is no match.
        list(0) = Nothing
        Assert.Equal(-1, list.GetIndexByID_(7))
    End Sub
End Class
