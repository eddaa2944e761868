' Keeps 101 permission flags (indices 0 to 100) for one subsystem, identified by the numeric text
' in Sistema, and moves them to and from three tables: PaPerm for users, PaPerm_Pues for positions
' and PaPermGroup for groups. The save methods delete the owner's rows for that subsystem and
' insert one row for each flag set to True, all in one transaction. Sistema must therefore hold a
' numeric string before any of them runs. The readers build an object from a query by setting the
' flag named by each row's CmId. GetAllPerms_ merges the user, position and group rows into a
' single object.
Imports System.Collections.Generic
Imports System.Linq
Imports DataAccess = LORVAVEX.EVRERA.DataAccess
Namespace Classes
<Serializable()>
Public Class CLS_PERMISOS

    'CONSULTA QUE RECIBE LA TABLA PaPerm, UN ID Y QUE EME REGRESE EL PERMISO POR EL ID length(CmId)
    '<-------------------------------------------->

    Private _PERMIT(100) As Boolean

    Private _SISTEMA As String
    Private _IDSIST As Integer

    'PARA SETEAR EL PERMISO EN EL ARREGLO
    '<-------------------------------------------->
    Default Public Property Permiso(ByVal Index As Integer) As Boolean
        Get
            ' Index must be 0 to 100; any other value throws IndexOutOfRangeException. Because
            ' this is the default property, oPerm(5) reads or writes flag 5.
            Return _PERMIT(Index)
        End Get
        Set(ByVal value As Boolean)
            _PERMIT(Index) = value
        End Set
    End Property

    'Esta propiedad indica a que sistema pertenecen los permisos administrados
    '<-------------------------------------------->
    Public Property Sistema() As String
        Get
            ' Stored as text, but every SQL builder runs Integer.Parse on it. A value such as "7"
            ' works, while Nothing or "A" sends the save methods into their catch.
            Return _SISTEMA
        End Get
        Set(ByVal value As String)
            _SISTEMA = value
        End Set
    End Property


    'REGRESA 1 SI SE INSERTO CORRECTAEMTE EL PERMISO, PORQUE NO SE PUEDE DUPLICAR
    Public Function Save(ByVal UserID As Integer, ByVal cSistema As String) As Integer
        ' Overwrites Sistema before delegating, so the object stays tied to cSistema after the
        ' call.
        _SISTEMA = cSistema
        Return Save(UserID)
    End Function
    ''' <summary>
    ''' Replaces this user's rows for the current subsystem only; rows for other subsystems are
    ''' untouched. For example, flags 3 and 7 with Sistema "2" delete the user's subsystem-2 rows,
    ''' then insert (user, 2, 3) and (user, 2, 7). The result is whatever the last ExecuteNonQuery
    ''' returned: the final insert when any flag is set, otherwise the delete.
    ''' </summary>
    Public Function Save(ByVal UserID As Integer) As Integer
        Try
            ' Opens on the shared CONN_STRING_PASS; SavePermisos runs the same routine on a
            ' connection string passed in by the caller.
            Using Transaccion As New DataAccess.CLS_SqlCommandWithTransaction([GLOBAL].CONFIG.CONN_STRING_PASS)
                'PRIMERO BORRAMOS TODOS LOS PERMISOS DEL SISTEMA DE ESE USUARIOS
                Dim Res As Integer = Transaccion.ExecuteNonQuery("Delete from PaPerm " + _
                                        "Where CmIdSist = " + Integer.Parse(Sistema).ToString() + " and IDUSUARIO = " + UserID.ToString())

                Dim i As Integer
                For i = 0 To 100
                    'VERIFICAMOS SI TIENE EL PREMISO
                    If Permiso(i) = True Then
                        ' VALUES has no column list, so the insert depends on the table's column
                        ' order being owner, subsystem, permission. The owner id is sent as a
                        ' quoted string.
                        Res = Transaccion.ExecuteNonQuery("Insert into PaPerm " + _
                                            "VALUES  ( '" + UserID.ToString() + "'" + _
                                            ", " + Integer.Parse(Sistema).ToString() + _
                                            " , " + i.ToString + ")")
                        'SI LLEGO AQUI SIGNIFICA QUE SI SE PUDO INSERTAR EL PERMISO
                    End If
                Next
                ' Reached only once the delete and every insert have run without an exception.
                Transaccion.CommitTransaction()
                Return Res
            End Using

        Catch ex As Exception
            ' The delete and the inserts share one transaction, so an insert failing here rolls
            ' the delete back and this subsystem's earlier rows stay.
            System.Windows.Forms.MessageBox.Show("IMPOSIBLE GUARDAR PERMISOS" + vbCrLf + ex.Message)
            ' In this Integer function, False is returned as 0.
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Removes the user's rows across every subsystem, not just Sistema. On an error it shows a
    ''' message box and falls through, returning the Integer default of 0.
    ''' </summary>
    Public Function DeleteByUser(ByVal UserId As Integer) As Integer
        Try
            Return DataAccess.SqlHelper.ExecuteNonQuery("Delete from PaPerm " + _
                                    "Where IDUSUARIO = " + UserId.ToString(), [GLOBAL].CONFIG.CONN_STRING_PASS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("IMPOSIBLE BORRAR PERMISOS" + vbCrLf + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same delete-then-insert pattern as Save, applied to PaPerm_Pues and keyed by ID_PUES for a
    ''' position.
    ''' </summary>
    Public Function SetPermisosPuesto_(ByVal PuestoID As Integer) As Integer
        Try
            Using Transaccion As New DataAccess.CLS_SqlCommandWithTransaction([GLOBAL].CONFIG.CONN_STRING_PASS)
                'PRIMERO BORRAMOS TODOS LOS PERMISOS DEL SISTEMA DE ESE USUARIOS
                Dim Res As Integer = Transaccion.ExecuteNonQuery("Delete from PaPerm_Pues " + _
                                        "Where CmIdSist = " + Integer.Parse(Sistema).ToString() + " and ID_PUES = " + PuestoID.ToString())

                Dim i As Integer
                For i = 0 To 100
                    'VERIFICAMOS SI TIENE EL PREMISO
                    If Permiso(i) = True Then
                        Res = Transaccion.ExecuteNonQuery("Insert into PaPerm_Pues " + _
                                            "VALUES  ( '" + PuestoID.ToString() + "'" + _
                                            ", " + Integer.Parse(Sistema).ToString() + _
                                            " , " + i.ToString + ")")
                        'SI LLEGO AQUI SIGNIFICA QUE SI SE PUDO INSERTAR EL PERMISO
                    End If
                Next
                Transaccion.CommitTransaction()
                Return Res
            End Using

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("IMPOSIBLE GUARDAR PERMISOS" + vbCrLf + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for PaPermGroup keyed by cmGroupId, so the group's grants for the current
    ''' subsystem are replaced as a whole.
    ''' </summary>
    Public Function SetPermGroup_(ByVal GroupID As Integer) As Integer
        Try
            Using Transaccion As New DataAccess.CLS_SqlCommandWithTransaction([GLOBAL].CONFIG.CONN_STRING_PASS)
                'PRIMERO BORRAMOS TODOS LOS PERMISOS DEL SISTEMA DE ESE USUARIOS
                Dim Res As Integer = Transaccion.ExecuteNonQuery("Delete from PaPermGroup " + _
                                        "Where CmIdSist = " + Integer.Parse(Sistema).ToString() + " and cmGroupId = " + GroupID.ToString())

                Dim i As Integer
                For i = 0 To 100
                    'VERIFICAMOS SI TIENE EL PREMISO
                    If Permiso(i) = True Then
                        Res = Transaccion.ExecuteNonQuery("Insert into PaPermGroup " + _
                                            "VALUES  ( '" + GroupID.ToString() + "'" + _
                                            ", " + Integer.Parse(Sistema).ToString() + _
                                            " , " + i.ToString + ")")
                        'SI LLEGO AQUI SIGNIFICA QUE SI SE PUDO INSERTAR EL PERMISO
                    End If
                Next
                Transaccion.CommitTransaction()
                Return Res
            End Using

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("IMPOSIBLE GUARDAR PERMISOS" + vbCrLf + ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds a separate object and copies Sistema and all 101 flags one by one, so changing the
    ''' copy leaves this instance alone. If an exception occurs, the message box is shown and
    ''' Nothing is returned.
    ''' </summary>
    Public Function Copy() As CLS_PERMISOS
        Dim oPerm As CLS_PERMISOS
        Try
            oPerm = New CLS_PERMISOS
            'LE COPIAMOS LOS DATOS 
            oPerm.Sistema = Me.Sistema
            '*************************************
            Dim i As Integer
            For i = 0 To 100
                oPerm.Permiso(i) = Me.Permiso(i)
            Next
            Copy = oPerm
        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show("IMPOSIBLE COPIAR PERMISOS" + vbCrLf + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Identical to Save except that the transaction opens on ConexionStringsP instead of
    ''' CONN_STRING_PASS.
    ''' </summary>
    Public Function SavePermisos(ByVal UserID As Integer, ByVal ConexionStringsP As String) As Integer
        Try
            Using Transaccion As New DataAccess.CLS_SqlCommandWithTransaction(ConexionStringsP)
                Dim Res As Integer = Transaccion.ExecuteNonQuery("Delete from PaPerm " + _
                                        "Where CmIdSist = " + Integer.Parse(Sistema).ToString() + " and IDUSUARIO = " + UserID.ToString())

                Dim i As Integer
                For i = 0 To 100
                    'VERIFICAMOS SI TIENE EL PREMISO
                    If Permiso(i) = True Then
                        Res = Transaccion.ExecuteNonQuery("Insert into PaPerm " + _
                                            "VALUES  ( '" + UserID.ToString() + "'" + _
                                            ", " + Integer.Parse(Sistema).ToString() + _
                                            " , " + i.ToString + ")")
                        'SI LLEGO AQUI SIGNIFICA QUE SI SE PUDO INSERTAR EL PERMISO
                    End If
                Next
                Transaccion.CommitTransaction()
                Return Res
            End Using

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("IMPOSIBLE GUARDAR PERMISOS" + vbCrLf + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw PaPerm rows for that permission and subsystem across all users. On an error
    ''' it shows a message and returns Nothing.
    ''' </summary>
    Public Shared Function GetPermitById_(ByVal PermitId As Integer, ByVal nIDSIST As Integer) As DataTable
        Try
            GetPermitById_ = DataAccess.SqlHelper.ExecuteDatatable("Select * from PaPerm " + _
                                   " Where CmIdSist = " + nIDSIST.ToString + " and CmId = " + CStr(PermitId), [GLOBAL].CONFIG.CONN_STRING_PASS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("IMPOSIBLE OBTENER PERMISO" + vbCrLf + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' There is no error handling here, so a failing query propagates to the caller.
    ''' </summary>
    Public Shared Function GetAllPermisosBySystem_(ByVal nIDSIST As Integer) As DataTable
        GetAllPermisosBySystem_ = DataAccess.SqlHelper.ExecuteDatatable("Select * from PaPerm " + _
                                                                        " Where CmIdSist = " + nIDSIST.ToString, [GLOBAL].CONFIG.CONN_STRING_PASS)
    End Function
    ''' <summary>
    ''' Returns distinct subsystem and permission pairs across every subsystem for the user. Only
    ''' direct user grants are included, not position or group ones.
    ''' </summary>
    Public Shared Function GetAllPermisosByUser_(ByVal nIDUSER As Integer) As DataTable
        GetAllPermisosByUser_ = DataAccess.SqlHelper.ExecuteDatatable("Select distinct cmidsist, CmId from PaPerm " + _
                                                                     " Where IdUsuario = " + nIDUSER.ToString, [GLOBAL].CONFIG.CONN_STRING_PASS)
    End Function

    ''' <summary>
    ''' Flags are only ever set to True, so the result is the union of the user's own rows, the
    ''' position's rows and each group's rows. For example, user grant 1, position grant 4 and group
    ''' grants 1 and 9 give flags 1, 4 and 9.
    ''' </summary>
    Public Shared Function GetAllPerms_(ByVal nIDSIST As Integer, ByVal nIDUSER As Integer, ByVal PositionId As Integer, ByVal GroupId As Integer) As CLS_PERMISOS
        'Primero obtenemos todos los permisos que tenga diractamente el usuario
        Dim oPermAllUser As New CLS_PERMISOS
        GetAllPermsAndParseToPerms_("Select * from PaPerm " + _
                                                                    " Where CmIdSist = " + nIDSIST.ToString + " and IDUSUARIO = " + nIDUSER.ToString, nIDSIST, oPermAllUser)

        'Luego su puesto
        GetAllPermsAndParseToPerms_("Select * from PaPerm_Pues " + _
                                                                    " Where CmIdSist = " + nIDSIST.ToString + " and  ID_PUES = " + CStr(PositionId), nIDSIST, oPermAllUser)

        'Luego el grupo
        Dim DaUserGrouopsId As List(Of Integer) = CLS_GROUP.GroupsIdsByUserId(nIDUSER)
        ' When GroupsIdsByUserId returns Nothing, group grants are skipped and only the user and
        ' position flags remain.
        If Not DaUserGrouopsId Is Nothing Then
            For Each UGroupIdUS As Integer In DaUserGrouopsId
                ' Each group is queried on its own and merged into the same object. Because the
                ' helper catches its own errors, a failing query loses only that source's flags.
                GetAllPermsAndParseToPerms_("Select * from PaPermGroup " + _
                                                               " Where CmIdSist = " + nIDSIST.ToString + " and cmGroupId = " + CStr(UGroupIdUS), nIDSIST, oPermAllUser)
            Next
        End If

        GetAllPerms_ = oPermAllUser
    End Function


    Public Shared Function GetPermisosByUserAndSystem_(ByVal nIDSIST As Integer, ByVal nIDUSER As Integer) As CLS_PERMISOS
        Return GetPermissions_("Select * from PaPerm " + _
                                " Where CmIdSist = " + nIDSIST.ToString + " and IDUSUARIO = " + nIDUSER.ToString, nIDSIST)
    End Function

    Public Shared Function GetPermisosByPuestoAndSystem_(ByVal nIDSIST As Integer, ByVal nID_PUES As Integer) As CLS_PERMISOS
        Return GetPermissions_("Select * from PaPerm_Pues " + _
                                " Where CmIdSist = " + nIDSIST.ToString + " and  ID_PUES = " + nID_PUES.ToString, nIDSIST)
    End Function


    Public Shared Function GetPermByGroupAndSystem_(ByVal nIDSIST As Integer, ByVal GroupId As Integer) As CLS_PERMISOS
        Return GetPermissions_("Select * from PaPermGroup " + _
                                " Where CmIdSist = " + nIDSIST.ToString + " and cmGroupId = " + GroupId.ToString, nIDSIST)
    End Function

    ''' <summary>
    ''' Reader behind the single-source getters. Sistema is set from nIDSIST even when no rows come
    ''' back, so an empty result is a valid all-False object. Exceptions, including a CmId outside 0
    ''' to 100, are not caught here.
    ''' </summary>
    Private Shared Function GetPermissions_(ByVal Squery As String, ByVal nIDSIST As Integer) As CLS_PERMISOS
        Dim DT As DataTable = DataAccess.SqlHelper.ExecuteDatatable(Squery, [GLOBAL].CONFIG.CONN_STRING_PASS)

        Dim oPermUser As New CLS_PERMISOS
        oPermUser.Sistema = CStr(nIDSIST)
        If DT Is Nothing = False Then
            Dim oRw As DataRow
            For Each oRw In DT.Rows
                oPermUser.Permiso(CInt(oRw("CmId"))) = True
            Next
        End If
        Return oPermUser
    End Function

    ''' <summary>
    ''' Merges rather than replaces: flags already True in oPerm are kept, and each row's CmId only
    ''' switches a flag on. An out-of-range CmId throws and ends this source's loop, but flags set
    ''' from earlier rows stay.
    ''' </summary>
    Private Shared Sub GetAllPermsAndParseToPerms_(ByVal Squery As String, ByVal nIDSIST As Integer, ByRef oPerm As CLS_PERMISOS)
        Try
            Dim PermUserDt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(Squery, [GLOBAL].CONFIG.CONN_STRING_PASS)
            'Pasamos los permisos a un objeto clase permisos paga mayor facilidad
            oPerm.Sistema = CStr(nIDSIST)
            If PermUserDt Is Nothing = False Then
                Dim oRw As DataRow
                For Each oRw In PermUserDt.Rows
                    oPerm.Permiso(CInt(oRw("CmId"))) = True
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("IMPOSIBLE OBTENER TODOS LOS PERMISOS" + vbCrLf + ex.Message)
        End Try

    End Sub


End Class
End Namespace
