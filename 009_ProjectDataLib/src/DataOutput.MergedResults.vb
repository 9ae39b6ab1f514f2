' Reads computed quantity results from the project database and turns them into DataResult and
' Feature objects held in Visual Basic Collections. Four query methods each run one SQL statement
' through the shared db helper, clearing its parameters first. They map the first result table
' into DataResult objects by column name, and each returns an empty collection when no DataSet
' comes back. GetFeatureResult groups feature text rows into nested collections keyed by fx_no.
' MergeDataResult takes two already-filled DataSets, maps their columns by position, and places
' each row of the second set under the first-set row its parentId points to.
Imports System.Data.SQLite
Imports SqlDB
Imports System.Data.Common
Imports Microsoft.Win32
Imports System.Security.Cryptography
Partial Public Class DataOutput


    ''' <summary>
    ''' Builds one ordered list from a QD DataSet and a DE DataSet. Both sets are first converted to
    ''' DataResult lists by column position, then the DE rows are nested under their QD parents.
    ''' Either argument may be Nothing and is then treated as having no rows. When a DataSet is
    ''' given, its Tables(0) must exist.
    ''' </summary>
    Private Function MergeDataResult(ByVal dsQDResult As System.Data.DataSet, ByVal dsDEResult As System.Data.DataSet) As Collection
        Dim dataresultcollection As New Collection
        Dim qdresultcollection As New Collection
        If Not dsQDResult Is Nothing Then
            ' Columns are read by position, so the QD query must return them in this order: tz_nr,
            ' is_cs, qd_no, id, qd_name, qd_dw, prop, formula, result, cptClass, remark, TQD. If a
            ' column is moved in the SQL, the wrong field is filled without any error.
            For i = 0 To dsQDResult.Tables(0).Rows.Count - 1
                Dim singleRowresult As New DataResult
                ' A Nothing or DBNull cell is skipped, so that field keeps whatever default
                ' DataResult gives it instead of raising a cast error. The same guard repeats for
                ' every column below.
                If Not dsQDResult.Tables(0).Rows(i).Item(0) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(0))) Then
                    singleRowresult.tz_nr = dsQDResult.Tables(0).Rows(i).Item(0)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(1) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(1))) Then
                    singleRowresult.is_cs = dsQDResult.Tables(0).Rows(i).Item(1)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(2) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(2))) Then
                    singleRowresult.qd_no = dsQDResult.Tables(0).Rows(i).Item(2)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(3) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(3))) Then
                    singleRowresult.id = dsQDResult.Tables(0).Rows(i).Item(3)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(4) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(4))) Then
                    singleRowresult.qd_name = dsQDResult.Tables(0).Rows(i).Item(4)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(5) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(5))) Then
                    singleRowresult.qd_dw = dsQDResult.Tables(0).Rows(i).Item(5)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(6) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(6))) Then
                    singleRowresult.prop = dsQDResult.Tables(0).Rows(i).Item(6)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(7) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(7))) Then
                    singleRowresult.formula = dsQDResult.Tables(0).Rows(i).Item(7)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(8) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(8))) Then
                    singleRowresult.result = dsQDResult.Tables(0).Rows(i).Item(8)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(9) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(9))) Then
                    singleRowresult.cptClass = dsQDResult.Tables(0).Rows(i).Item(9)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(10) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(10))) Then
                    singleRowresult.remark = dsQDResult.Tables(0).Rows(i).Item(10)
                End If
                If Not dsQDResult.Tables(0).Rows(i).Item(11) Is Nothing AndAlso Not (IsDBNull(dsQDResult.Tables(0).Rows(i).Item(11))) Then
                    singleRowresult.TQD = dsQDResult.Tables(0).Rows(i).Item(11)
                End If
                ' Rows are added without a key, so the list keeps the DataSet's row order and
                ' allows duplicates.
                qdresultcollection.Add(singleRowresult)
            Next
        End If
        Dim deresultcollection As New Collection
        If Not dsDEResult Is Nothing Then
            ' The DE column order differs from the QD order. Position 0 is de_no, 1 is id, and
            ' position 6 holds parentId, which the merge below uses to link each DE row to a QD
            ' row.
            For i = 0 To dsDEResult.Tables(0).Rows.Count - 1
                Dim singleRowresult As New DataResult
                If Not dsDEResult.Tables(0).Rows(i).Item(0) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(0))) Then
                    singleRowresult.de_no = dsDEResult.Tables(0).Rows(i).Item(0)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(1) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(1))) Then
                    singleRowresult.id = dsDEResult.Tables(0).Rows(i).Item(1)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(2) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(2))) Then
                    singleRowresult.qd_no = dsDEResult.Tables(0).Rows(i).Item(2)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(3) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(3))) Then
                    singleRowresult.qd_name = dsDEResult.Tables(0).Rows(i).Item(3)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(4) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(4))) Then
                    singleRowresult.qd_dw = dsDEResult.Tables(0).Rows(i).Item(4)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(5) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(5))) Then
                    singleRowresult.prop = dsDEResult.Tables(0).Rows(i).Item(5)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(6) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(6))) Then
                    singleRowresult.parentId = dsDEResult.Tables(0).Rows(i).Item(6)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(7) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(7))) Then
                    singleRowresult.formula = dsDEResult.Tables(0).Rows(i).Item(7)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(8) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(8))) Then
                    singleRowresult.result = dsDEResult.Tables(0).Rows(i).Item(8)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(9) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(9))) Then
                    singleRowresult.cptClass = dsDEResult.Tables(0).Rows(i).Item(9)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(10) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(10))) Then
                    singleRowresult.remark = dsDEResult.Tables(0).Rows(i).Item(10)
                End If
                If Not dsDEResult.Tables(0).Rows(i).Item(11) Is Nothing AndAlso Not (IsDBNull(dsDEResult.Tables(0).Rows(i).Item(11))) Then
                    singleRowresult.TQD = dsDEResult.Tables(0).Rows(i).Item(11)
                End If
                deresultcollection.Add(singleRowresult)
            Next
        End If

        ' When there are QD rows, each QD row is written out and immediately followed by every DE
        ' row whose parentId matches its id. For example, QD ids 5 and 7 with DE parentIds "7",
        ' "5" and "" give QD5, DE(5), QD7, DE(7). The DE row with an empty parentId, and any DE
        ' row whose parentId matches no QD id, does not appear in the output.
        If qdresultcollection.Count > 0 Then
            For Each qd As DataResult In qdresultcollection
                dataresultcollection.Add(qd)
                ' The full DE list is scanned once per QD row, so the work grows with QD count
                ' times DE count. A DE row that matches two QD rows with the same id is added
                ' twice.
                For Each de As DataResult In deresultcollection
                    If Not IsDBNull(qd.id) AndAlso de.parentId <> "" Then
                        ' The QD id is turned into text with CStr before the comparison, so a
                        ' numeric id of 5 matches a parentId of "5".
                        If de.parentId = CStr(qd.id) Then
                            dataresultcollection.Add(de)
                        End If
                    End If
                Next
            Next
        Else
            ' With no QD rows there is nothing to nest under, so every DE row is returned in its
            ' original order, whatever its parentId.
            For Each de As DataResult In deresultcollection
                dataresultcollection.Add(de)
            Next
        End If
        Return dataresultcollection
    End Function
    ''' <summary>
    ''' Groups feature text by fx_no. The result is a Collection keyed by fx_no whose items are
    ''' Collections of Feature objects, and each inner list keeps the query's row order. If no
    ''' DataSet is returned, the outer collection is empty.
    ''' </summary>
    Private Function GetFeatureResult() As Collection
        ' Rows with an empty tz_nr are filtered out in SQL. Sorting by fx_no makes the groups
        ' appear in the outer collection in fx_no order.
        Dim sqlstr As String = "select fx_no,tz_nr from sys_qd_xmtz2 where tz_nr<>'' order by fx_no"
        ' Parameters are cleared first so that none left on the shared db object by an earlier
        ' query are sent with this statement, which takes none.
        db.SqlParameters.Clear()
        Dim dsresult As DataSet = Nothing
        db.QueryInterfacePara(sqlstr, dsresult, "")
        Dim resultcollection As New Collection
        If dsresult Is Nothing Then
            Return resultcollection
        Else
            Dim featurecollection As Collection = Nothing
            For i = 0 To dsresult.Tables(0).Rows.Count - 1
                ' Visual Basic Collection keys are strings compared without regard to case, so
                ' fx_no values that differ only in letter case share one group.
                If resultcollection.Contains(dsresult.Tables(0).Rows(i).Item(0)) Then
                    featurecollection = resultcollection.Item(dsresult.Tables(0).Rows(i).Item(0))
                Else
                    featurecollection = New Collection
                    ' A new group is registered under its fx_no key before its first Feature is
                    ' added, so the lookup above finds it for later rows. For example, rows (A,x),
                    ' (A,y), (B,z) give group A with two Features and group B with one.
                    resultcollection.Add(featurecollection, dsresult.Tables(0).Rows(i).Item(0))
                End If
                Dim singleFeature As New Feature
                singleFeature.fx_no = dsresult.Tables(0).Rows(i).Item(0)
                singleFeature.tz_nr = dsresult.Tables(0).Rows(i).Item(1)
                featurecollection.Add(singleFeature)
            Next
            Return resultcollection
        End If
    End Function
    ''' <summary>
    ''' Returns one DataResult for each computed result joined to its item detail row, with no
    ''' filter on property, so items of every property kind appear together. Rows whose result
    ''' compares equal to '0' are left out by the SQL. The id, is_cs and parentId fields are not
    ''' read here.
    ''' </summary>
    Private Function GetQDDEFBCS() As Collection
        ' The join condition a.id=b.pid ties each result row to the item it was computed for. An
        ' item with several result rows yields several DataResult objects.
        Dim sqlstr As String = "Select a.qd_no,a.qd_name,a.qd_dw,a.Property,b.formula,b.result,b.cptclass,b.remark,b.TQD from pub_cpt_item_detail As a,ins_compute_result_naviswork As b where a.id=b.pid And b.result<>'0'"
        db.SqlParameters.Clear()
        Dim dsresult As DataSet = Nothing
        db.QueryInterfacePara(sqlstr, dsresult, "")
        Dim resultcollection As New Collection
        If dsresult Is Nothing Then
            Return resultcollection
        Else
            For Each dr As DataRow In dsresult.Tables(0).Rows
                Dim singleresult As New DataResult
                ' DataRow lookup by column name ignores case here, so "property" below finds the
                ' column the SQL names "Property". Null cells leave the field at its default, as
                ' in MergeDataResult.
                If Not dr.Item("qd_no") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_no")) Then
                    singleresult.qd_no = dr.Item("qd_no")
                End If
                If Not dr.Item("qd_name") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_name")) Then
                    singleresult.qd_name = dr.Item("qd_name")
                End If
                If Not dr.Item("qd_dw") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_dw")) Then
                    singleresult.qd_dw = dr.Item("qd_dw")
                End If
                If Not dr.Item("property") Is Nothing AndAlso Not IsDBNull(dr.Item("property")) Then
                    singleresult.prop = dr.Item("property")
                End If
                If Not dr.Item("formula") Is Nothing AndAlso Not IsDBNull(dr.Item("formula")) Then
                    singleresult.formula = dr.Item("formula")
                End If
                If Not dr.Item("result") Is Nothing AndAlso Not IsDBNull(dr.Item("result")) Then
                    singleresult.result = dr.Item("result")
                End If
                If Not dr.Item("cptclass") Is Nothing AndAlso Not IsDBNull(dr.Item("cptclass")) Then
                    singleresult.cptClass = dr.Item("cptclass")
                End If
                If Not dr.Item("remark") Is Nothing AndAlso Not IsDBNull(dr.Item("remark")) Then
                    singleresult.remark = dr.Item("remark")
                End If
                If Not dr.Item("TQD") Is Nothing AndAlso Not IsDBNull(dr.Item("TQD")) Then
                    singleresult.TQD = dr.Item("TQD")
                End If
                ' Each row is added without a key, so duplicate qd_no values are all kept in query
                ' order.
                resultcollection.Add(singleresult)
            Next
            Return resultcollection
        End If

    End Function
    ''' <summary>
    ''' Same mapping as GetQDDEFBCS, but the SQL keeps only items whose property equals '清单'. The
    ''' table aliases are swapped relative to that query, with a as the result table and b as the
    ''' item table.
    ''' </summary>
    Private Function GetQDFBCS() As Collection
        ' Only rows whose item property equals the literal '清单' and whose result is not '0' are
        ' returned. The id column is not selected, so the id field stays unset.
        Dim sqlstr As String = "select a.formula,a.result ,a.cptclass,a.remark,a.TQD,b.qd_no,b.qd_name,b.qd_dw,b.property from ins_compute_result_naviswork as a ,pub_cpt_item_detail as b where b.id=a.pid and b.property='清单' and a.result<>'0'"
        db.SqlParameters.Clear()
        Dim dsresult As DataSet = Nothing
        db.QueryInterfacePara(sqlstr, dsresult, "")
        Dim resultcollection As New Collection
        If dsresult Is Nothing Then
            Return resultcollection
        Else
            For Each dr As DataRow In dsresult.Tables(0).Rows
                Dim singleresult As New DataResult
                If Not dr.Item("qd_no") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_no")) Then
                    singleresult.qd_no = dr.Item("qd_no")
                End If
                If Not dr.Item("qd_name") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_name")) Then
                    singleresult.qd_name = dr.Item("qd_name")
                End If
                If Not dr.Item("qd_dw") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_dw")) Then
                    singleresult.qd_dw = dr.Item("qd_dw")
                End If
                If Not dr.Item("property") Is Nothing AndAlso Not IsDBNull(dr.Item("property")) Then
                    singleresult.prop = dr.Item("property")
                End If
                If Not dr.Item("formula") Is Nothing AndAlso Not IsDBNull(dr.Item("formula")) Then
                    singleresult.formula = dr.Item("formula")
                End If
                If Not dr.Item("result") Is Nothing AndAlso Not IsDBNull(dr.Item("result")) Then
                    singleresult.result = dr.Item("result")
                End If
                If Not dr.Item("cptclass") Is Nothing AndAlso Not IsDBNull(dr.Item("cptclass")) Then
                    singleresult.cptClass = dr.Item("cptclass")
                End If
                If Not dr.Item("remark") Is Nothing AndAlso Not IsDBNull(dr.Item("remark")) Then
                    singleresult.remark = dr.Item("remark")
                End If
                If Not dr.Item("TQD") Is Nothing AndAlso Not IsDBNull(dr.Item("TQD")) Then
                    singleresult.TQD = dr.Item("TQD")
                End If
                resultcollection.Add(singleresult)
            Next
            Return resultcollection
        End If
    End Function
    ''' <summary>
    ''' Same as GetQDFBCS except that the property filter is the literal '定额'. The results therefore
    ''' hold only items of that property kind.
    ''' </summary>
    Private Function GetDEFBCS() As Collection
        ' Apart from the property literal, this SQL is identical to the one in GetQDFBCS. A change
        ' to the selected columns must be made in both, or the named lookups below will fail.
        Dim sqlstr As String = "select a.formula,a.result ,a.cptclass,a.remark,a.TQD,b.qd_no,b.qd_name,b.qd_dw,b.property from ins_compute_result_naviswork as a ,pub_cpt_item_detail as b where b.id=a.pid and b.property='定额' and a.result<>'0'"
        db.SqlParameters.Clear()
        Dim dsresult As DataSet = Nothing
        db.QueryInterfacePara(sqlstr, dsresult, "")
        Dim resultcollection As New Collection
        If dsresult Is Nothing Then
            Return resultcollection
        Else
            For Each dr As DataRow In dsresult.Tables(0).Rows
                Dim singleresult As New DataResult
                If Not dr.Item("qd_no") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_no")) Then
                    singleresult.qd_no = dr.Item("qd_no")
                End If
                If Not dr.Item("qd_name") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_name")) Then
                    singleresult.qd_name = dr.Item("qd_name")
                End If
                If Not dr.Item("qd_dw") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_dw")) Then
                    singleresult.qd_dw = dr.Item("qd_dw")
                End If
                If Not dr.Item("property") Is Nothing AndAlso Not IsDBNull(dr.Item("property")) Then
                    singleresult.prop = dr.Item("property")
                End If
                If Not dr.Item("formula") Is Nothing AndAlso Not IsDBNull(dr.Item("formula")) Then
                    singleresult.formula = dr.Item("formula")
                End If
                If Not dr.Item("result") Is Nothing AndAlso Not IsDBNull(dr.Item("result")) Then
                    singleresult.result = dr.Item("result")
                End If
                If Not dr.Item("cptclass") Is Nothing AndAlso Not IsDBNull(dr.Item("cptclass")) Then
                    singleresult.cptClass = dr.Item("cptclass")
                End If
                If Not dr.Item("remark") Is Nothing AndAlso Not IsDBNull(dr.Item("remark")) Then
                    singleresult.remark = dr.Item("remark")
                End If
                If Not dr.Item("TQD") Is Nothing AndAlso Not IsDBNull(dr.Item("TQD")) Then
                    singleresult.TQD = dr.Item("TQD")
                End If
                resultcollection.Add(singleresult)
            Next
            Return resultcollection
        End If
    End Function
    ''' <summary>
    ''' Like GetQDFBCS, but it also joins pub_qdk on qd_no and keeps only rows whose is_cs is 0. It
    ''' reads id and is_cs too, so each result carries its item id.
    ''' </summary>
    Private Function GetQDFB() As Collection
        ' The extra join runs on qd_no. If pub_qdk holds several rows with the same qd_no and
        ' is_cs=0, each matching result row is returned once per such pub_qdk row.
        Dim sqlstr As String = "select a.formula,a.result ,a.cptclass,a.remark,a.TQD,b.qd_no,b.qd_name,b.qd_dw,b.property,b.id,c.is_cs from ins_compute_result_naviswork as a ,pub_cpt_item_detail as b,pub_qdk as c where b.id=a.pid and b.property='清单' and a.result<>'0' and c.is_cs=0 and b.qd_no=c.qd_no"
        db.SqlParameters.Clear()
        Dim dsresult As DataSet = Nothing
        db.QueryInterfacePara(sqlstr, dsresult, "")

        Dim resultcollection As New Collection
        If dsresult Is Nothing Then
            Return resultcollection
        Else
            For Each dr As DataRow In dsresult.Tables(0).Rows
                Dim singleresult As New DataResult
                ' Since the SQL filters on c.is_cs=0, every filled is_cs value here is 0. The
                ' check still guards against a Nothing or DBNull cell.
                If Not dr.Item("is_cs") Is Nothing AndAlso Not IsDBNull(dr.Item("is_cs")) Then
                    singleresult.is_cs = dr.Item("is_cs")
                End If
                If Not dr.Item("qd_no") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_no")) Then
                    singleresult.qd_no = dr.Item("qd_no")
                End If
                ' id is read from the item detail table. This is the value MergeDataResult
                ' compares, as text, against a DE row's parentId.
                If Not dr.Item("id") Is Nothing AndAlso Not IsDBNull(dr.Item("id")) Then
                    singleresult.id = dr.Item("id")
                End If
                If Not dr.Item("qd_name") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_name")) Then
                    singleresult.qd_name = dr.Item("qd_name")
                End If
                If Not dr.Item("qd_dw") Is Nothing AndAlso Not IsDBNull(dr.Item("qd_dw")) Then
                    singleresult.qd_dw = dr.Item("qd_dw")
                End If
                If Not dr.Item("property") Is Nothing AndAlso Not IsDBNull(dr.Item("property")) Then
                    singleresult.prop = dr.Item("property")
                End If
                If Not dr.Item("formula") Is Nothing AndAlso Not IsDBNull(dr.Item("formula")) Then
                    singleresult.formula = dr.Item("formula")
                End If
                If Not dr.Item("result") Is Nothing AndAlso Not IsDBNull(dr.Item("result")) Then
                    singleresult.result = dr.Item("result")
                End If
                If Not dr.Item("cptclass") Is Nothing AndAlso Not IsDBNull(dr.Item("cptclass")) Then
                    singleresult.cptClass = dr.Item("cptclass")
                End If
                If Not dr.Item("remark") Is Nothing AndAlso Not IsDBNull(dr.Item("remark")) Then
                    singleresult.remark = dr.Item("remark")
                End If
                If Not dr.Item("TQD") Is Nothing AndAlso Not IsDBNull(dr.Item("TQD")) Then
                    singleresult.TQD = dr.Item("TQD")
                End If
                ' Results are added without a key, in the order the database returns them, because
                ' the SQL has no ORDER BY.
                resultcollection.Add(singleresult)
            Next
            Return resultcollection
        End If
    End Function
End Class
