Imports System.Data.SqlClient
Imports AlleVia.Common.Streams
Imports SMAP6.Base.DB

Namespace Base
    ''' <summary>
    ''' The tables the NX (UGS) integration reads: piping connection sets (cs_*), bolted
    ''' connections (bc) and frame-design profiles (fw), one set of rows per part GUID.
    ''' </summary>
    Public NotInheritable Class UGS
        ''' <summary>
        ''' The private constructor means no instance is ever made; every member is Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Each call opens its own connection and runs one statement with args as name/value pairs.
        ''' cs_Change_PipClass reads the result as the number of rows changed, where 0 means no row
        ''' matched.
        ''' </summary>
        Private Shared Function Run(ByVal sql As String, ByVal ParamArray args() As Object) As Integer
            Using conn As SqlConnection = Administrative.Get_Connection()
                Return Administrative.Execute(conn, sql, args)
            End Using
        End Function

        ''' <summary>-1 marks a value the stream does not have: stored as NULL.</summary>
        Private Shared Function NullIfMissing(ByVal d As Double) As Object
            ' The test is an exact match on -1: NullIfMissing(-1) gives Nothing, stored as NULL,
            ' while NullIfMissing(2.5) gives 2.5.
            If d = -1 Then Return Nothing
            Return d
        End Function

        ''' <summary>The id of the connection set with this name; the set is added when missing.</summary>
        Public Shared Function cs_Add(ByVal name As String) As Integer
            ' The lookup, the insert and the re-read share one connection. A Nothing from Scalar
            ' is taken to mean no set has that name yet.
            Using conn As SqlConnection = Administrative.Get_Connection()
                Dim id As Object = Administrative.Scalar(conn, "SELECT id_cs FROM dbo.cs_def WHERE name = @n", "@n", name)
                If id Is Nothing Then
                    Administrative.Execute(conn, "INSERT INTO dbo.cs_def (name) VALUES (@n)", "@n", name)
                    ' After the insert, the id is read back as the highest id_cs for that name. If
                    ' several rows share the name, the newest one is returned.
                    id = Administrative.Scalar(conn, "SELECT MAX(id_cs) FROM dbo.cs_def WHERE name = @n", "@n", name)
                End If
                Return CInt(id)
            End Using
        End Function

        Public Shared Sub cs_Add_Val(ByVal aguid As String, ByVal id_cs As Integer, ByVal numVal As Double, ByVal strDisplay As String, ByVal nUnit As Integer, ByVal nUnitClass As Integer,
                                     ByVal nValFormat As Integer, ByVal NS As Double, ByVal WT As String, ByVal CD As Integer, ByVal ET As Integer, ByVal SN As Integer, ByVal strVal As String, ByVal id_norm As Integer)
            ' NS, CD, ET and SN are stored as their ToString text. numVal, nUnit, nUnitClass,
            ' nValFormat and id_norm go in as numbers, and WT and strVal pass through unchanged.
            Run("INSERT INTO dbo.cs_val (aguid, id_cs, numval, strdisplay, unit, unitclass, valformat, ns, wt, cd, et, sn, strval, id_norm) " &
                "VALUES (@g, @cs, @num, @disp, @u, @uc, @vf, @ns, @wt, @cd, @et, @sn, @str, @norm)",
                "@g", aguid, "@cs", id_cs, "@num", numVal, "@disp", strDisplay, "@u", nUnit, "@uc", nUnitClass, "@vf", nValFormat,
                "@ns", NS.ToString, "@wt", WT, "@cd", CD.ToString, "@et", ET.ToString, "@sn", SN.ToString, "@str", strVal, "@norm", id_norm)
        End Sub

        ''' <summary>The part type text shown for the part's connection sets.</summary>
        Public Shared Sub cs_change_desc(ByVal aguid As String, ByVal description As String)
            ' Deleting first and then inserting keeps one description row per part. A second call
            ' leaves only the second text.
            Run("DELETE FROM dbo.cs_val_sec WHERE aguid = @g", "@g", aguid)
            Run("INSERT INTO dbo.cs_val_sec (aguid, description) VALUES (@g, @d)", "@g", aguid, "@d", description)
        End Sub

        ''' <summary>The piping class of the part.</summary>
        Public Shared Sub cs_Change_PipClass(ByVal aguid As String, ByVal pipClass As String)
            ' The update is tried first. When the part has no cs_val_norm row yet (0 rows
            ' changed), a row is inserted with the highest id_norm among the part's cs_val rows.
            ' That id is NULL unless cs_Add_Val has already run for the part.
            If Run("UPDATE dbo.cs_val_norm SET pipclass = @p WHERE aguid = @g", "@p", pipClass, "@g", aguid) = 0 Then
                Run("INSERT INTO dbo.cs_val_norm (aguid, id_norm, pipclass) VALUES (@g, (SELECT MAX(id_norm) FROM dbo.cs_val WHERE aguid = @g), @p)", "@g", aguid, "@p", pipClass)
            End If
        End Sub

        Public Shared Sub cs_Remove(ByVal aguid As String)
            ' The part is cleared from all three value tables, each on its own connection. The
            ' named sets in cs_def stay.
            For Each table As String In {"cs_val", "cs_val_norm", "cs_val_sec"}
                Run("DELETE FROM dbo." & table & " WHERE aguid = @g", "@g", aguid)
            Next
        End Sub

        ''' <summary>Registers the part as a frame-design profile of the norm.</summary>
        Public Shared Sub FW_Add(ByVal aguid As String, ByVal id_norm As Integer, ByVal partType As String)
            ' Removing first keeps at most one fw row per part, so registering again replaces the
            ' row instead of adding a second one.
            FW_Remove(aguid)
            ' norma gets the NORM_ID member name for id_norm, or the number as text when the enum
            ' has no such member. The id_norm column keeps the number itself.
            Run("INSERT INTO dbo.fw (aguid, norma, parttype, id_norm) VALUES (@g, @n, @t, @id)",
                "@g", aguid, "@n", CType(id_norm, NORM_ID).ToString, "@t", partType, "@id", id_norm)
        End Sub

        Public Shared Sub FW_Remove(ByVal aguid As String)
            Run("DELETE FROM dbo.fw WHERE aguid = @g", "@g", aguid)
        End Sub

        ''' <summary>The bolted-connection values of one part variant (replacing earlier ones).</summary>
        Public Shared Sub BC_Add(ByVal aguid As String, ByVal type As Double, ByVal io As Double, ByVal cd As Double, ByVal sn As Double, ByVal os As Double, ByVal ns As Double, ByVal z As Double,
                                 ByVal ref As String, ByVal p_cg As Double, ByVal p_ce As Double, ByVal p_ph As Double, ByVal pod As Double, ByVal pos As Double, ByVal d As Double,
                                 ByVal ref_rd As String, ByVal dn As Double, ByVal p_len As Double, ByVal id_norm As Integer, ByVal catGUID As String)
            ' This is the same replace pattern as FW_Add: the old bc row of the part goes before
            ' the new one is written.
            BC_Remove(aguid)
            ' type, io, cd and sn are stored as text, and the other Double values as numbers; in
            ' both groups -1 becomes NULL. ref, ref_rd and catGUID pass through as given.
            Run("INSERT INTO dbo.bc (aguid, type, io, cd, sn, os, ns, z, ref, p_cg, p_ce, p_ph, pod, pos, d, ref_rd, dn, p_len, id_norm, CatGUID) " &
                "VALUES (@g, @type, @io, @cd, @sn, @os, @ns, @z, @ref, @cg, @ce, @ph, @pod, @pos, @d, @rd, @dn, @len, @norm, @cat)",
                "@g", aguid, "@type", If(type = -1, Nothing, type.ToString), "@io", If(io = -1, Nothing, io.ToString), "@cd", If(cd = -1, Nothing, cd.ToString),
                "@sn", If(sn = -1, Nothing, sn.ToString), "@os", NullIfMissing(os), "@ns", NullIfMissing(ns), "@z", NullIfMissing(z), "@ref", ref, "@cg", NullIfMissing(p_cg), "@ce", NullIfMissing(p_ce),
                "@ph", NullIfMissing(p_ph), "@pod", NullIfMissing(pod), "@pos", NullIfMissing(pos), "@d", NullIfMissing(d), "@rd", ref_rd, "@dn", NullIfMissing(dn), "@len", NullIfMissing(p_len), "@norm", id_norm, "@cat", catGUID)
        End Sub

        Public Shared Sub BC_change_desc(ByVal aguid As String, ByVal description As String)
            ' This only changes an existing bc row. Before BC_Add has run for the part, no row
            ' matches and nothing is stored.
            Run("UPDATE dbo.bc SET description = @d WHERE aguid = @g", "@d", description, "@g", aguid)
        End Sub

        Public Shared Sub BC_Remove(ByVal aguid As String)
            Run("DELETE FROM dbo.bc WHERE aguid = @g", "@g", aguid)
        End Sub
    End Class

    ''' <summary>A category in a category tree.</summary>
    Public Class CatNode
        Inherits TreeNode
        Public ID As Integer
        Public Specification As String
        Public catGUID As String
        Public Catalog As Integer
        Public Norm As Integer
        Public nPartVersion As Integer
        ''' <summary>Visual navigation code of the category.</summary>
        Public VNC As String = String.Empty

        ''' <summary>
        ''' text becomes the TreeNode label, and the other arguments are copied into the public
        ''' fields. VNC is not set here, so it stays empty until a caller assigns it.
        ''' </summary>
        Public Sub New(ByVal text As String, ByVal specification As String, ByVal id As Integer, ByVal catGUID As String, ByVal catalog As Integer, ByVal norm As Integer, ByVal nPartVersion As Integer)
            MyBase.New(text)
            Me.Specification = specification
            Me.ID = id
            Me.catGUID = catGUID
            Me.Catalog = catalog
            Me.Norm = norm
            Me.nPartVersion = nPartVersion
        End Sub
    End Class
End Namespace
