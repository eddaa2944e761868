' Holds CLS_PERMISOS objects in an ArrayList. The shared factories fill it with one entry per row
' of the system table from CLS_SISTEMA, each holding a user's or a position's direct grants for
' that system. GetIndexByID_ then finds an entry by comparing its Sistema text with a numeric
' subsystem id.
Imports System.Collections.Generic
Imports System.Linq

Namespace Classes
Public Class CLS_PERMISOS_COLLECTION
    Implements ICollection

    ''' <summary>
    ''' Elements reach the list only through typed members, which keeps the cast in the indexer
    ''' valid.
    ''' </summary>
    Private Permisosinfo As New ArrayList

    Default Public Property Item(ByVal index As Integer) As CLS_PERMISOS
        Get
            Return CType(Permisosinfo(index), CLS_PERMISOS)
        End Get
        Set(ByVal value As CLS_PERMISOS)
            Permisosinfo(index) = value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return Permisosinfo.Count
        End Get
    End Property
    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' SyncRoot is the collection itself and IsSynchronized is False, so callers sharing it across
    ''' threads must lock on it themselves.
    ''' </summary>
    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return Me
        End Get
    End Property

    Public Sub Add(ByVal mPERMISOS As CLS_PERMISOS)
        Permisosinfo.Add(mPERMISOS)
    End Sub
    Public Sub Remove(ByVal mPERMISOS As CLS_PERMISOS)
        Permisosinfo.Remove(mPERMISOS)
    End Sub
    Public Sub RemoveAt(ByVal index As Integer)
        Permisosinfo.RemoveAt(index)
    End Sub
    Public Sub Clear()
        Permisosinfo.Clear()
    End Sub

    Public Function IndexOf(ByVal mPERMISOS As CLS_PERMISOS) As Integer
        Return Permisosinfo.IndexOf(mPERMISOS)
    End Function

    ''' <summary>
    ''' Writes entries in list order starting at index. Array.SetValue throws if the array is too
    ''' short or its element type doesn't fit.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        For Each Entry As Object In Permisosinfo
            array.SetValue(Entry, index)
            index += 1
        Next
    End Sub
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Permisosinfo.GetEnumerator()
    End Function

    ''' <summary>
    ''' Returns the position of the first entry whose Sistema equals nID, or -1. The comparison of
    ''' the string with the Integer is numeric, so "5" matches 5. If that conversion throws, the
    ''' catch returns -1 without checking later entries.
    ''' </summary>
    Public Function GetIndexByID_(ByVal nID As Integer) As Integer
        Dim nIndex As Integer = -1
        Try
            Dim Ii As Integer
            For Ii = 0 To Permisosinfo.Count - 1
                If CType(Permisosinfo.Item(Ii), CLS_PERMISOS).Sistema = nID Then
                    nIndex = Ii
                    Return nIndex
                End If
            Next
            Return nIndex
        Catch ex As Exception
            Return nIndex
        End Try
    End Function

    ''' <summary>
    ''' Adds one entry per row of GetAllSistemas_, in table order, each holding only the position's
    ''' PaPerm_Pues flags for that system. Any exception, including one from GetPermissions_, is
    ''' swallowed and Nothing is returned.
    ''' </summary>
    Public Shared Function GetPuestoPermisosCollection_(ByVal nIdPuesto As Integer) As CLS_PERMISOS_COLLECTION
        Try
            Dim PermCollectionPuesto As New CLS_PERMISOS_COLLECTION
            Dim DTsist As DataTable = CLS_SISTEMA.GetAllSistemas_()

            'Obtenemos los permisos de cada sistema
            If DTsist Is Nothing = False Then
                For Each oRw As DataRow In DTsist.Rows
                    PermCollectionPuesto.Add(CLS_PERMISOS.GetPermisosByPuestoAndSystem_(CInt(oRw("CmId")), nIdPuesto))
                Next
            End If
            Return PermCollectionPuesto

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Same walk for a user's direct PaPerm grants. Unlike GetAllPerms_, position and group grants
    ''' are not merged in here.
    ''' </summary>
    Public Shared Function GetUserPermisosCollection_(ByVal nIdUser As Integer) As CLS_PERMISOS_COLLECTION

        Try

            Dim DTsist As DataTable = CLS_SISTEMA.GetAllSistemas_()
            Dim PermCollectionUser As New CLS_PERMISOS_COLLECTION

            'Obtenemos los permisos de cada sistema
            If DTsist Is Nothing = False Then
                'Obtenemos los permisos de cada sistema
                For Each oRw As DataRow In DTsist.Rows
                    PermCollectionUser.Add(CLS_PERMISOS.GetPermisosByUserAndSystem_(CInt(oRw("CmId")), nIdUser))
                Next
            End If

            Return PermCollectionUser

        Catch ex As Exception

        End Try

    End Function
End Class
End Namespace
