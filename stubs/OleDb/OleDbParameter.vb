' Stand-in for System.Data.OleDb.OleDbParameter and OleDbParameterCollection, which Mono does not
' implement: the values of an OleDbCommand's positional ? parameters, in the order they are added.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data.Common

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Overrides Property DbType() As DbType = DbType.Object
        Public Overrides Property Direction() As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable() As Boolean
        Public Overrides Property ParameterName() As String
        Public Overrides Property Size() As Integer
        Public Overrides Property SourceColumn() As String
        Public Overrides Property SourceColumnNullMapping() As Boolean
        Public Overrides Property SourceVersion() As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value() As Object

        Public Overrides Sub ResetDbType()
            DbType = DbType.Object
        End Sub
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly m_List As New List(Of OleDbParameter)()

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Dim lp_Parameter As New OleDbParameter(parameterName, value)
            m_List.Add(lp_Parameter)
            Return lp_Parameter
        End Function

        ''' <summary>
        ''' A null value is stored as a null entry here, whereas the OLE DB collection rejects it
        ''' with ArgumentNullException.
        ''' </summary>
        Public Overrides Function Add(ByVal value As Object) As Integer
            m_List.Add(CType(value, OleDbParameter))
            Return m_List.Count - 1
        End Function

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each lo_Value As Object In values
                Add(lo_Value)
            Next
        End Sub

        Public Overrides Sub Clear()
            m_List.Clear()
        End Sub

        Public Overrides Function Contains(ByVal value As Object) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            CType(m_List, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides ReadOnly Property Count() As Integer
            Get
                Return m_List.Count
            End Get
        End Property

        Public Overrides Function GetEnumerator() As IEnumerator
            Return m_List.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(ByVal index As Integer) As DbParameter
            Return m_List(index)
        End Function

        ''' <summary>
        ''' An unknown name makes IndexOf return -1, so the list throws ArgumentOutOfRangeException,
        ''' whereas the OLE DB collection throws IndexOutOfRangeException; RemoveAt and SetParameter
        ''' by name behave the same way here.
        ''' </summary>
        Protected Overrides Function GetParameter(ByVal parameterName As String) As DbParameter
            Return m_List(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(ByVal value As Object) As Integer
            Return m_List.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Return m_List.FindIndex(Function(lp_Parameter) String.Equals(lp_Parameter.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            m_List.Insert(index, CType(value, OleDbParameter))
        End Sub

        ''' <summary>
        ''' Removing a parameter that is not in the list does nothing here, whereas the OLE DB
        ''' collection throws ArgumentException.
        ''' </summary>
        Public Overrides Sub Remove(ByVal value As Object)
            m_List.Remove(CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(ByVal index As Integer)
            m_List.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(ByVal parameterName As String)
            m_List.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(ByVal index As Integer, ByVal value As DbParameter)
            m_List(index) = CType(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As DbParameter)
            m_List(IndexOf(parameterName)) = CType(value, OleDbParameter)
        End Sub

        Public Overrides ReadOnly Property SyncRoot() As Object
            Get
                Return CType(m_List, ICollection).SyncRoot
            End Get
        End Property
    End Class

End Namespace
