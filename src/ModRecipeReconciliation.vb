' Reconciles recipe tables across the members of a recipe group. CompareSchemasAndData first loads
' each member's process system, data system, recipe table and dataset, and gathers every distinct
' upper-cased model name. It then compares each pair of members once, in both directions. It looks
' for models and columns found on one side only, and for values that differ. In each pair the
' earlier member takes the master side of the mismatch types and the later member the child side.
Imports BeltadorNeighborhood
Imports BeltadorData = BeltadorEngine3.BeltadorData

Module ModRecipeReconciliation

    ''' <summary>
    ''' The result tuple holds four items. Item1 lists every model seen in any member. Item2 lists
    ''' each model with at least one mismatch. Item3 maps a model to entries of (master process
    ''' system GUID, child process system GUID, mismatch). Item4 holds the loaded member data, keyed
    ''' as built below. Models are compared after ToUpper, so x1 and X1 count as one model.
    ''' </summary>
    Public Function CompareSchemasAndData (rg as RecipeGroup) as Tuple(of List(of String),List(of String),Dictionary(of String, List(of Tuple(of String, String, BeltadorData.BeltadorDataMismatch))),Dictionary(of String, Tuple(of ProcessSystem, BeltadorSystem, BeltadorData.Table, DataSet))) 
        
        ' Keyed by member (system and process GUID), so two members on the same system are both
        ' compared. A member that cannot be loaded stops the comparison with its error.
        Dim dicGuidModelTableDataset as Dictionary(of String, Tuple(of ProcessSystem, BeltadorSystem, BeltadorData.Table, dataset))= New Dictionary(of String, Tuple(of ProcessSystem, BeltadorSystem, BeltadorData.Table, dataset))
        ' Contains keeps each upper-cased model once, in the order it is first seen.
        Dim RecipesOverall as list(of String)= new list(of string)
        Dim RecipesMismatched as list(of string)= new list(of string)
        ' Every recorded mismatch also adds its model to RecipesMismatched, so that list holds
        ' exactly the keys of this dictionary.
        Dim RecipeAnywhereMismatches as  Dictionary(of String, List(of Tuple(of String, String, BeltadorData.BeltadorDataMismatch)))= New Dictionary(of String, List(of Tuple(of String, String,  BeltadorData.BeltadorDataMismatch)))

        Dim tupGuidModelTableData as  Tuple(of ProcessSystem, BeltadorSystem, BeltadorData.Table, dataset)= Nothing
        Dim DSys as BeltadorSystem = Nothing
        dim DT as BeltadorData.Table = nothing
        Dim dsrtf As dataset = nothing
        Dim ps As ProcessSystem = Nothing
        ' A failure ends the comparison rather than running it over part of the group; the
        ' caller shows the error.
        For Each rgm As RecipeGroupMember In rg.Members
            DSys = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Systems(rgm.SystemGUID)
            ' These messages only report. Execution goes on, and the null is dereferenced on the
            ' next use, which throws and ends the comparison.
            if Dsys is Nothing then msgbox("Sys nothing")
            Dim p As BeltadorNeighborhood.Process = BeltadorNeighborhood.BeltadorNeighborhood.GetInstance.Processes(rgm.ProcessGUID)
            If p Is Nothing Then MsgBox("p nothing")
            ' The process is looked up per system, so one process can name a different recipe
            ' table and model field on each system.
            ps = p.ProcessSystems(DSys.GUID)
            If ps Is Nothing Then MsgBox("ps nothing")
            Dt = DSys.Tables(ps.RecipeTable)
            If Dt is Nothing Then msgbox("Tbl nothing)")
            ' The rows come from the system's SystemData entry, looked up by the table's name.
            Dsrtf = DSys.SystemData(Dt.Name).DataSet
                If  dsrtf is Nothing Then msgbox("ds nothing")
            tupGuidModelTableData = Tuple.Create(ps, DSys, Dt, dsrtf)
            ' Add throws if the group holds the same system and process pair twice, so a
            ' duplicated member ends the comparison.
            dicGuidModelTableDataset.Add(DSys.GUID & "|" & rgm.ProcessGUID,tupGuidModelTableData)
            ' Every system's models are collected, also those found only on a child side.
            For Each dr As DataRow In dsrtf.Tables(0).Rows
                ' A DBNull model reads as an empty string and is then counted as one more model.
                Dim model As String = dr.Item(ps.RecipeModelField).ToString.ToUpper
                If Not RecipesOverall.Contains(model) Then RecipesOverall.Add(model)
            Next
        Next

        ' Index j starts at i + 1, so each unordered pair is compared once. With members A, B and
        ' C the pairs are (A,B), (A,C) and (B,C), and the lower index acts as master.
        For i As Integer = 0 To dicGuidModelTableDataset.Count - 1
            Dim t1data = dicGuidModelTableDataset.ElementAt(i).Value
            ' The comparison iterates and filters copies of the datasets, not the datasets kept in
            ' the dictionary and returned in Item4.
            Dim curdsrtf as DataSet = t1data.Item4.copy
            For j As Integer = i + 1 To dicGuidModelTableDataset.Count - 1
                Dim t2data = dicGuidModelTableDataset.ElementAt(j).Value
                If Not t2data Is t1data Then
                    Dim clonedt2 as dataset = t2data.Item4.copy
                    For Each dr as Datarow In curdsrtf.tables(0).rows
                        Dim t1model as String = dr.item(t1data.Item1.RecipeModelField).ToString.ToUpper
                        ' Single quotes are doubled for the filter expression: model O'RING
                        ' becomes the literal 'O''RING'. Each side is filtered on its own model
                        ' field name.
                        Dim relrows = clonedt2.tables(0).select(t2data.item1.RecipeModelField & "='" & t1model.Replace("'", "''") & "'")
                        ' Example: the master holds X and Y, and the child holds X and Z. Y is
                        ' recorded here as ModelExistsInMasterNotChild. Z is caught by the reverse
                        ' pass, and X goes on to the column comparison.
                        If relrows.length = 0 Then
                            If RecipeAnywhereMismatches.containskey(t1model) then
                                ' Model-level mismatches carry an empty field name, since no
                                ' single column is involved.
                                RecipeAnywhereMismatches(t1model).add(Tuple.Create(t1data.Item1.GUID, t2data.Item1.GUID, New BeltadorData.BeltadorDataMismatch("",BeltadorData.BeltadorDataMismatch.BeltadorDataMismatchType.ModelExistsInMasterNotChild)))
                            Else
                                Dim dmcol as new List(of Tuple(of String, String, BeltadorData.BeltadorDataMismatch))
                                dmcol.add(Tuple.Create(t1data.Item1.GUID, t2data.Item1.GUID, New BeltadorData.BeltadorDataMismatch("",BeltadorData.BeltadorDataMismatch.BeltadorDataMismatchType.ModelExistsInMasterNotChild)))
                                RecipeAnywhereMismatches.add(t1model, dmcol)
                            End If                            
                            If Not RecipesMismatched.contains(t1model) Then
                                RecipesMismatched.add(t1model)
                            End If
                        Else
                            ' Only the first matching child row is compared when the child holds
                            ' the same model more than once.
                            For Each dc As DataColumn In curdsrtf.tables(0).columns
                                ' Revision columns are skipped in both passes, so a model whose
                                ' only difference is in its revision columns is never marked.
                                If Not (dc.ColumnName = "RevNum" OrElse dc.ColumnName = "RevUser" OrElse dc.ColumnName = "RevDate") Then
                                    If clonedt2.tables(0).columns.contains(dc.ColumnName) then
                                        ' The shared Object.Equals compares boxed values. Two
                                        ' DBNulls are equal, but 5 as Integer against 5 as Long is
                                        ' not. Columns typed differently on the two sides
                                        ' therefore report ValueMismatch even when the numbers
                                        ' agree.
                                        If (Not Equals(relrows(0).Item(dc.ColumnName), dr.Item(dc.ColumnName))) Then
                                            If RecipeAnywhereMismatches.containskey(t1model) then
                                                RecipeAnywhereMismatches(t1model).add(Tuple.Create(t1data.Item1.GUID, t2data.Item1.GUID, New BeltadorData.BeltadorDataMismatch(dc.ColumnName,BeltadorData.BeltadorDataMismatch.BeltadorDataMismatchType.ValueMismatch)))
                                            Else
                                                Dim dmcol as new List(of Tuple(of String, String, BeltadorData.BeltadorDataMismatch))
                                                dmcol.add(Tuple.Create(t1data.Item1.GUID, t2data.Item1.GUID, New BeltadorData.BeltadorDataMismatch(dc.ColumnName,BeltadorData.BeltadorDataMismatch.BeltadorDataMismatchType.ValueMismatch)))
                                                RecipeAnywhereMismatches.add(t1model, dmcol)
                                            End If
                                            
                                            If Not RecipesMismatched.contains(t1model) Then
                                                RecipesMismatched.add(t1model)
                                            End If
                                        End If
                                    else
                                        ' This is recorded for each master model that found a
                                        ' child row, so a missing column appears under every such
                                        ' model, not once per pair.
                                        If RecipeAnywhereMismatches.containskey(t1model) then
                                                RecipeAnywhereMismatches(t1model).add(Tuple.Create(t1data.Item1.GUID, t2data.Item1.GUID, New BeltadorData.BeltadorDataMismatch(dc.ColumnName,BeltadorData.BeltadorDataMismatch.BeltadorDataMismatchType.FieldExistsInMasterNotChild)))
                                        Else
                                            Dim dmcol as new List(of Tuple(of String, String, BeltadorData.BeltadorDataMismatch))
                                            dmcol.add(Tuple.Create(t1data.Item1.GUID, t2data.Item1.GUID, New BeltadorData.BeltadorDataMismatch(dc.ColumnName,BeltadorData.BeltadorDataMismatch.BeltadorDataMismatchType.FieldExistsInMasterNotChild)))
                                            RecipeAnywhereMismatches.add(t1model, dmcol)
                                        End If
                                        If Not RecipesMismatched.contains(t1model) Then
                                            RecipesMismatched.add(t1model)
                                        End If
                                    End If
                                    
                                End If
                            Next
                       
                        End If
                    Next              
                    
                    ' The reverse pass runs from the child side. It adds only models and columns
                    ' missing from the master, because the forward pass has already compared the
                    ' values.
                    For Each dr As Datarow In clonedt2.tables(0).rows
                        Dim t2model As String = dr.item(t2data.Item1.RecipeModelField).ToString.ToUpper
                        Dim relrows = curdsrtf.tables(0).select( t1data.item1.RecipeModelField & "='" & t2model.Replace("'", "''") & "'")
                        If    relrows.length = 0 Then
                            ' These entries keep the same (master, child) GUID order as the
                            ' forward pass, so the mismatch type alone tells which side lacks the
                            ' model.
                            If RecipeAnywhereMismatches.containskey(t2model) then
                                RecipeAnywhereMismatches(t2model).add(Tuple.Create(t1data.Item1.GUID, t2data.Item1.GUID, New BeltadorData.BeltadorDataMismatch("",BeltadorData.BeltadorDataMismatch.BeltadorDataMismatchType.ModelExistsInChildNotMaster)))
                            Else
                                Dim dmcol as new List(of Tuple(of String, String, BeltadorData.BeltadorDataMismatch))
                                dmcol.add(Tuple.Create(t1data.Item1.GUID, t2data.Item1.GUID, New BeltadorData.BeltadorDataMismatch("",BeltadorData.BeltadorDataMismatch.BeltadorDataMismatchType.ModelExistsInChildNotMaster)))
                                RecipeAnywhereMismatches.add(t2model, dmcol)
                            End If                            
                            If Not RecipesMismatched.contains(t2model) Then
                                RecipesMismatched.add(t2model)
                            End If
                        Else
                            
                            For Each dc As DataColumn In clonedt2.tables(0).columns
                                If Not (dc.ColumnName = "RevNum" OrElse dc.ColumnName = "RevUser" OrElse dc.ColumnName = "RevDate") Then
                                    ' Columns present on both sides were handled in the forward
                                    ' pass, so only child-only columns are recorded here.
                                    If Not curdsrtf.tables(0).columns.contains(dc.ColumnName) then
                                        If RecipeAnywhereMismatches.containskey(t2model) then
                                            RecipeAnywhereMismatches(t2model).add(Tuple.Create(t1data.Item1.GUID, t2data.Item1.GUID, New BeltadorData.BeltadorDataMismatch(dc.ColumnName,BeltadorData.BeltadorDataMismatch.BeltadorDataMismatchType.FieldExistsInChildNotMaster)))
                                        Else
                                            Dim dmcol as new List(of Tuple(of String, String, BeltadorData.BeltadorDataMismatch))
                                            dmcol.add(Tuple.Create(t1data.Item1.GUID, t2data.Item1.GUID, New BeltadorData.BeltadorDataMismatch(dc.ColumnName,BeltadorData.BeltadorDataMismatch.BeltadorDataMismatchType.FieldExistsInChildNotMaster)))
                                            RecipeAnywhereMismatches.add(t2model, dmcol)
                                        End If 
                                        If Not RecipesMismatched.contains(t2model) Then
                                            RecipesMismatched.add(t2model)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next            
                End If
            Next
        Next
         
        ' Item4 returns the loaded member data unchanged, so the caller can use each member's
        ' tables without loading them again.
        Return Tuple.Create(RecipesOverall, RecipesMismatched, RecipeAnywhereMismatches, dicGuidModelTableDataset)
    End Function
       
End Module
