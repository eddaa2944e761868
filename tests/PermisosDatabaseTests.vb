''' <summary>
''' Saves and reads CLS_PERMISOS against the PASS database of the shared fixture, starting each test
''' with empty permission, position, group and membership tables and two subsystems, 2 and 1. Saving
''' must replace one user's flags in one subsystem only, and a failing insert must keep the flags
''' saved before. Effective flags must be the union of user, position and member groups, and
''' collections must hold one entry per subsystem.
''' </summary>
<Collection("db")>
Public Class PermisosDatabaseTests
    Private ReadOnly Pass As String

    Public Sub New(ByVal fixture As SqlServerFixture)
        Pass = [GLOBAL].CONFIG.CONN_STRING_PASS
        SqlHelper.ExecuteNonQuery("DELETE FROM PaPerm; DELETE FROM PaPerm_Pues; DELETE FROM PaPermGroup; DELETE FROM UsuarioGrupo; DELETE FROM Sistemas", Pass)
        SqlHelper.ExecuteNonQuery("INSERT INTO Sistemas (CmId, Nombre) VALUES (2, 'Ventas'); INSERT INTO Sistemas (CmId, Nombre) VALUES (1, 'Nomina')", Pass)
    End Sub

    Private Shared Function Flags(ByVal Sistema As Integer, ParamArray Indexes() As Integer) As CLS_PERMISOS
        Dim perm As New CLS_PERMISOS With {.Sistema = CStr(Sistema)}
        For Each index As Integer In Indexes
            perm(index) = True
        Next
        Return perm
    End Function

    ''' <summary>
    ''' Flag indexes run from 0 through 100, which Range(0, 101) covers.
    ''' </summary>
    Private Shared Function SetFlags(ByVal perm As CLS_PERMISOS) As Integer()
        Return Enumerable.Range(0, 101).Where(Function(i) perm(i)).ToArray()
    End Function

    <Fact>
    Public Sub SaveReplacesTheUsersFlagsOfOneSubsystem()
        Flags(2, 1, 4, 100).Save(7)
        Flags(1, 9).Save(7)
        Assert.Equal({1, 4, 100}, SetFlags(CLS_PERMISOS.GetPermisosByUserAndSystem_(2, 7)))
        ' Replacing subsystem 2 with {5} drops 1, 4 and 100 and leaves subsystem 1's {9} alone.
        Flags(2, 5).Save(7, "2")
        Assert.Equal({5}, SetFlags(CLS_PERMISOS.GetPermisosByUserAndSystem_(2, 7)))
        Assert.Equal({9}, SetFlags(CLS_PERMISOS.GetPermisosByUserAndSystem_(1, 7)))
        Flags(2, 6).SavePermisos(8, Pass)
        ' Subsystem 2 now has flag 5 for user 7 and flag 6 for user 8, and only user 8 has flag 6.
        Assert.Equal(2, CLS_PERMISOS.GetAllPermisosBySystem_(2).Rows.Count)
        Assert.Equal(1, CLS_PERMISOS.GetPermitById_(6, 2).Rows.Count)
        Assert.Equal(2, CLS_PERMISOS.GetAllPermisosByUser_(7).Rows.Count)
        ' Called on a subsystem 2 object, yet every row of user 7 goes, in both subsystems.
        CLS_PERMISOS.GetPermisosByUserAndSystem_(2, 7).DeleteByUser(7)
        Assert.Equal(0, CLS_PERMISOS.GetAllPermisosByUser_(7).Rows.Count)
    End Sub

    <Fact>
    Public Sub AnInsertThatFailsKeepsTheFlagsThatWereSaved()
        Const Table As String = "CREATE TABLE PaPerm (IDUSUARIO INT NOT NULL, CmIdSist INT NOT NULL, CmId INT NOT NULL{0})"
        ' The CHECK makes an insert of flag 7 fail, so saving {5, 7} fails partway.
        SqlHelper.ExecuteNonQuery("DROP TABLE PaPerm; " & String.Format(Table, " CHECK (CmId <> 7)"), Pass)
        Try
            Flags(2, 3).Save(7)
            ' Registered before the failing save, so the message it shows is closed and the save
            ' can return.
            DialogDriver.WhenShown(Of Form)(Sub(f) f.Close()) ' the message of the failed save
            Assert.Equal(0, Flags(2, 5, 7).Save(7))
            Assert.Equal({3}, SetFlags(CLS_PERMISOS.GetPermisosByUserAndSystem_(2, 7)))
        Finally
            ' Recreates the table without the check, so later tests see the normal table even if
            ' an assertion failed.
            SqlHelper.ExecuteNonQuery("DROP TABLE PaPerm; " & String.Format(Table, ""), Pass)
        End Try
    End Sub

    <Fact>
    Public Sub EffectiveFlagsAreTheUnionOfUserPositionAndGroups()
        Flags(2, 3).Save(7)
        Flags(2, 5).SetPermisosPuesto_(11)
        Flags(2, 3, 7).SetPermGroup_(21)
        Flags(2, 8).SetPermGroup_(22)
        Flags(2, 9).SetPermGroup_(23)
        SqlHelper.ExecuteNonQuery("INSERT INTO UsuarioGrupo (IdUsuario, cmGroupId) VALUES (7, 21); INSERT INTO UsuarioGrupo (IdUsuario, cmGroupId) VALUES (7, 22)", Pass)
        Assert.Equal({5}, SetFlags(CLS_PERMISOS.GetPermisosByPuestoAndSystem_(2, 11)))
        Assert.Equal({3, 7}, SetFlags(CLS_PERMISOS.GetPermByGroupAndSystem_(2, 21)))
        Dim all As CLS_PERMISOS = CLS_PERMISOS.GetAllPerms_(2, 7, 11, 0)
        ' Union of user {3}, position 11 {5}, and groups 21 {3, 7} and 22 {8}; group 23 {9} has no
        ' member row for user 7, so 9 is absent.
        Assert.Equal({3, 5, 7, 8}, SetFlags(all))
        Assert.Equal("2", all.Sistema)
    End Sub

    <Fact>
    Public Sub CollectionsHoldOneEntryASubsystem()
        Flags(2, 4).Save(7)
        Flags(1, 6).SetPermisosPuesto_(11)
        Dim byUser As CLS_PERMISOS_COLLECTION = CLS_PERMISOS_COLLECTION.GetUserPermisosCollection_(7)
        Assert.Equal(2, byUser.Count)
        Assert.Equal({4}, SetFlags(byUser(byUser.GetIndexByID_(2))))
        ' Subsystem 1 still gets an entry, with no flags, since only position 11 has a flag there.
        Assert.Empty(SetFlags(byUser(byUser.GetIndexByID_(1))))
        Dim byPosition As CLS_PERMISOS_COLLECTION = CLS_PERMISOS_COLLECTION.GetPuestoPermisosCollection_(11)
        Assert.Equal({6}, SetFlags(byPosition(byPosition.GetIndexByID_(1))))
        Assert.Equal(-1, byPosition.GetIndexByID_(3))
    End Sub
End Class
