Imports System.Data
Imports SMAP6.Document

''' <summary>
''' Die Tabellen des Editors: Dateieigenschaften, Charakteristiken, BC und Piping. Spalten mit "_"
''' im Namen sind intern und werden im Grid nicht gezeigt; _idProp ist jeweils der Schlüssel.
''' </summary>
Public Class EditDataSet
    Inherits DataSet

    ''' <summary>
    ''' VB runs auto-property initialisers before the body of Sub New, so all four tables already
    ''' exist when the constructor adds them to the set.
    ''' </summary>
    Public ReadOnly Property FileProps As New FilePropsDataTable
    Public ReadOnly Property Chars As New CharsDataTable
    Public ReadOnly Property BC As New BCDataTable
    Public ReadOnly Property Piping As New PipingDataTable

    Public Sub New()
        DataSetName = "EditDataSet"
        ' AddRange attaches the tables in this order. Table names must be unique in the set, and a
        ' table instance can belong to only one DataSet.
        Tables.AddRange(New DataTable() {FileProps, Chars, BC, Piping})
    End Sub

    Public MustInherit Class EditTable(Of R As DataRow)
        Inherits TypedTable(Of R)
        ''' <summary>
        ''' cols alternates a column name and its type, as the subclasses pass them: name,
        ''' GetType(...), name, GetType(...).
        ''' </summary>
        Protected Sub New(ByVal name As String, ByVal ParamArray cols() As Object)
            MyBase.New(name, 1, cols)
        End Sub
        Public Function FindBy_idProp(ByVal _idProp As Integer) As R
            ' Rows.Find searches the table's primary key, so one must be set. It returns Nothing
            ' when no row has this _idProp, and CType then gives Nothing too.
            Return CType(Rows.Find(_idProp), R)
        End Function
    End Class

    Public Class FilePropsDataTable
        Inherits EditTable(Of FilePropsRow)
        Public Sub New()
            ' EditRow's strUnitClass and strUnit have no column in this table, so reading them on
            ' a FilePropsRow throws.
            MyBase.New("FileProps", "_idProp", GetType(Integer), "_nPropClass", GetType(Integer), "strName", GetType(String),
                       "strValue", GetType(String), "_nSort", GetType(Integer))
        End Sub
        Public Function NewFilePropsRow() As FilePropsRow
            Return NewTypedRow()
        End Function
        Public Sub AddFilePropsRow(ByVal row As FilePropsRow)
            ' Rows.Add attaches a row made by NewFilePropsRow. It throws when the row already
            ' belongs to a table, and it rejects a duplicate _idProp when that column is the
            ' primary key.
            Rows.Add(row)
        End Sub
        Public Function AddFilePropsRow(ByVal _idProp As Integer, ByVal _nPropClass As Integer, ByVal strName As String, ByVal strValue As String, ByVal _nSort As Integer) As FilePropsRow
            ' The values are passed on by position, in the same order as the columns in the
            ' constructor.
            Return AddTypedRow(_idProp, _nPropClass, strName, strValue, _nSort)
        End Function
    End Class

    Public Class CharsDataTable
        Inherits EditTable(Of CharsRow)
        Public Sub New()
            ' strConst and strDefault hold Boolean values. Chars has no strValue column because
            ' the value is in strValueVariable, so EditRow.strValue cannot be read on a CharsRow.
            MyBase.New("Chars", "_idProp", GetType(Integer), "_nPropClass", GetType(Integer), "strName", GetType(String),
                       "strConst", GetType(Boolean), "strValueVariable", GetType(String), "strUnitClass", GetType(String),
                       "strUnit", GetType(String), "strDefault", GetType(Boolean), "_nSort", GetType(Integer), "_nEdited", GetType(Integer))
        End Sub
        Public Function AddCharsRow(ByVal _idProp As Integer, ByVal _nPropClass As Integer, ByVal strName As String, ByVal strConst As Boolean,
                                    ByVal strValueVariable As String, ByVal strUnitClass As String, ByVal strUnit As String,
                                    ByVal strDefault As Boolean, ByVal _nSort As Integer, ByVal _nEdited As Integer) As CharsRow
            ' The ten values follow the column order of the constructor above.
            Return AddTypedRow(_idProp, _nPropClass, strName, strConst, strValueVariable, strUnitClass, strUnit, strDefault, _nSort, _nEdited)
        End Function
    End Class

    ''' <summary>BC und Piping: Name, Wert und Einheit je Attribut.</summary>
    Public MustInherit Class ValueTable(Of R As EditRow)
        Inherits EditTable(Of R)
        Protected Sub New(ByVal name As String)
            ' BC and Piping share these five columns and have neither _nPropClass nor _nSort, so
            ' EditRow._nPropClass throws on their rows.
            MyBase.New(name, "_idProp", GetType(Integer), "strName", GetType(String), "strValue", GetType(String),
                       "strUnitClass", GetType(String), "strUnit", GetType(String))
        End Sub
    End Class

    Public Class BCDataTable
        Inherits ValueTable(Of BCRow)
        Public Sub New()
            MyBase.New("BC")
        End Sub
        Public Function AddBCRow(ByVal _idProp As Integer, ByVal strName As String, ByVal strValue As String, ByVal strUnitClass As String, ByVal strUnit As String) As BCRow
            Return AddTypedRow(_idProp, strName, strValue, strUnitClass, strUnit)
        End Function
    End Class

    Public Class PipingDataTable
        Inherits ValueTable(Of PipingRow)
        Public Sub New()
            MyBase.New("Piping")
        End Sub
        Public Function AddPipingRow(ByVal _idProp As Integer, ByVal strName As String, ByVal strValue As String, ByVal strUnitClass As String, ByVal strUnit As String) As PipingRow
            Return AddTypedRow(_idProp, strName, strValue, strUnitClass, strUnit)
        End Function
    End Class

    ''' <summary>The columns the rows share; each table holds only those its rows read.</summary>
    Public MustInherit Class EditRow
        Inherits DataRow
        Protected Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Protected Function Text(ByVal col As String) As String
            ' DBNull reads as an empty string, so the string properties never return DBNull. A
            ' column name the row's table lacks still throws.
            Return If(IsDBNull(Me(col)), "", CStr(Me(col)))
        End Function
        Public Property _nPropClass As Integer
            Get
                ' CInt fails on DBNull, so _nPropClass must be set before it is read. The column
                ' does not exist on BC and Piping rows.
                Return CInt(Me("_nPropClass"))
            End Get
            Set(ByVal value As Integer)
                Me("_nPropClass") = value
            End Set
        End Property
        Public Property strName As String
            Get
                Return Text("strName")
            End Get
            Set(ByVal value As String)
                Me("strName") = value
            End Set
        End Property
        Public Property strValue As String
            Get
                Return Text("strValue")
            End Get
            Set(ByVal value As String)
                Me("strValue") = value
            End Set
        End Property
        Public Property strUnitClass As String
            Get
                Return Text("strUnitClass")
            End Get
            Set(ByVal value As String)
                Me("strUnitClass") = value
            End Set
        End Property
        Public Property strUnit As String
            Get
                Return Text("strUnit")
            End Get
            Set(ByVal value As String)
                Me("strUnit") = value
            End Set
        End Property
    End Class

    Public Class FilePropsRow
        Inherits EditRow
        ''' <summary>
        ''' Rows are built by their table through DataRowBuilder. Code outside this assembly cannot
        ''' create them directly.
        ''' </summary>
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property _idProp As Integer
            Get
                ' Like _nPropClass, this getter and _nSort throw when the column holds DBNull.
                Return CInt(Me("_idProp"))
            End Get
            Set(ByVal value As Integer)
                Me("_idProp") = value
            End Set
        End Property
        Public Property _nSort As Integer
            Get
                Return CInt(Me("_nSort"))
            End Get
            Set(ByVal value As Integer)
                Me("_nSort") = value
            End Set
        End Property
    End Class

    Public Class CharsRow
        Inherits EditRow
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Public Property strConst As Boolean
            Get
                ' CBool throws on DBNull, so strConst and strDefault must be set, as AddCharsRow
                ' does, before they are read.
                Return CBool(Me("strConst"))
            End Get
            Set(ByVal value As Boolean)
                Me("strConst") = value
            End Set
        End Property
        Public Property strValueVariable As String
            Get
                Return Text("strValueVariable")
            End Get
            Set(ByVal value As String)
                Me("strValueVariable") = value
            End Set
        End Property
        Public Property strDefault As Boolean
            Get
                Return CBool(Me("strDefault"))
            End Get
            Set(ByVal value As Boolean)
                Me("strDefault") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' BCRow and PipingRow add no members and read their four values through EditRow.
    ''' </summary>
    Public Class BCRow
        Inherits EditRow
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
    End Class

    Public Class PipingRow
        Inherits EditRow
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
    End Class
End Class
