' Writes one pipe-support record as a sectioned text file. Each section opens with a BEGIN line
' and closes with an END line, and the sections cover project data, support attributes, pipe data,
' up to two supporting steel members, a parts list and a CAD object list. The constructor does all
' the writing. ComputePoints2 turns the steel geometry into two base points per member. It relies
' on getStructureEnds to build nine edge lines through the member's key points, and on
' getWebFlange to choose which edges face the support. The remaining methods are vector and
' distance helpers for that geometry, plus OutDouble, which formats every number that goes into
' the file.
Imports System.IO
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Route.Middle
Imports Ingr.SP3D.Structure.Middle
Imports Ingr.SP3D.Support.Middle
''' <summary>
''' Holds no fields, so every value passes between methods as arguments or ByRef outputs; all work
''' happens when an instance is constructed.
''' </summary>
Public Class FinFileExport
    ''' <summary>
    ''' Writes the file at sPath only when a pipe run is found. sMsg is assigned only when there is
    ''' no pipe run or an exception is caught; otherwise it keeps the caller's value.
    ''' </summary>
    Public Sub New(oBo As BusinessObject, sPath As String, oNode As TreeNode, ByRef sMsg As String)
        Try
            Dim oDesignSupport As DesignSupport = oBo
            Dim RouteFeat As RouteFeature = Nothing
            Dim pPiperun As PipeRun = Nothing
            Dim BA1X, BA1Y, BA1Z, BA2X, BA2Y, BA2Z As Double
            Dim bHOR As Boolean

            ' Reuses the oBo parameter as the loop variable, which is why the support is captured
            ' into oDesignSupport first. The loop stops at the first supported object whose
            ' PathSpecification relation has exactly one target, and that object becomes the route
            ' feature.
            For Each oBo In oDesignSupport.SupportedObjects
                Dim oRel As RelationCollection = oBo.GetRelationship("PathSpecification", "thePathSystemInfo")
                If oRel IsNot Nothing Then
                    If oRel.TargetObjects.Count = 1 Then
                        pPiperun = oRel.TargetObjects(0)
                        RouteFeat = oBo
                        Exit For
                    End If
                End If
            Next

            'Haltepunkte versuchen zu finden, werden miteinbezogen um das Profil zu generieren
            Dim pStruct(1) As MemberPart
            ' Holds at most two supporting members, because the loop below exits once iCount
            ' passes 1. Any further supporting objects are ignored, and iCount ends at 0, 1 or 2.
            Dim iCount As Integer = 0

            For Each oBo In oDesignSupport.SupportingObjects
                pStruct(iCount) = oBo
                iCount = iCount + 1
                If iCount > 1 Then Exit For
            Next

            ' With no pipe run no file is created, since the StreamWriter is opened only in the
            ' Else branch.
            If pPiperun Is Nothing Then
                sMsg = "Support does not has a Piperun"
            Else


                ' The Using block closes the writer even when a later line throws. The exception
                ' then reaches the Catch, which can leave a partly written file behind.
                Using sw As New StreamWriter(sPath)

                    sw.WriteLine("BEGIN PROJECT-DATA")
                    sw.WriteLine(" PROJNAME      " & MiddleServiceProvider.SiteMgr.ActiveSite.ActivePlant.Name)
                    sw.WriteLine(" PROJDIRECTORY ")
                    sw.WriteLine(" PIPENAME      " & oDesignSupport.PrimaryRunName)
                    sw.WriteLine(" QUELLE        5")
                    sw.WriteLine("END PROJECT-DATA")

                    sw.WriteLine("BEGIN ASSEMBLY-DATA")
                    sw.WriteLine(" NAME          " & oDesignSupport.ToString)
                    sw.WriteLine(" DRAWING       ")
                    sw.WriteLine(" CALCNR        ")
                    sw.WriteLine(" NODENUMB      ")
                    sw.WriteLine(" LK_Typ        " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "LK_Typ", 1, 0))
                    sw.WriteLine(" LK_NUM        " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "LK_NUM", 1, 0))
                    sw.WriteLine(" RH_B_TYP      ")
                    sw.WriteLine(" RH_TYP        " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "RH_TYP", 1, 0))
                    sw.WriteLine(" DISTANCE      " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "DISTANCE", 1, 0))
                    sw.WriteLine(" LOAD-TYPE     " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "LOAD_TYPE", 1, 0))
                    sw.WriteLine(" SPRINGRATE_G  " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "SPRINGRATE_G", 1, 0))
                    sw.WriteLine(" FH_TYP        " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "FH_TYP", 1, 0))
                    sw.WriteLine(" SUPPORTOBID   " & oDesignSupport.ObjectID)
                    sw.WriteLine("END ASSEMBLY-DATA")

                    sw.WriteLine("BEGIN LOC-PLAN")
                    sw.WriteLine("END LOC-PLAN")

                    ' Unit direction of the route feature from its start to its end. It is written
                    ' as PIPEORIENT with factor 1, so it stays dimensionless.
                    Dim oDir As Vector = RouteFeat.EndLocation.Subtract(RouteFeat.StartLocation)
                    oDir.Length = 1

                    sw.WriteLine("BEGIN PIPE-DATA")
                    Dim dPipeDia As Double = pPiperun.NPD.Size
                    Dim sPipeUnit As String = pPiperun.NPD.Units
                    ' The in and mm cases do nothing; they exist only so that any other unit is
                    ' logged as an error. The unit is still written either way.
                    Select Case sPipeUnit.ToLower
                        Case "in"
                        Case "mm"
                        Case Else
                            gFrmLog.Output("Unknown NPD Unit: " & sPipeUnit, FrmLog.ErrorStates.ES_Error, "")
                    End Select
                    sw.WriteLine(" UOM            " & sPipeUnit.ToUpper)

                    ' NPD size is written unscaled, while positions and steel coordinates are
                    ' multiplied by 1000.
                    sw.WriteLine(" DIA            " & OutDouble(dPipeDia, 1.0))
                    sw.WriteLine(" POD            " & getProperty(RouteFeat, "IJRtePipePathFea", "OuterDiameter", 1000, 0))
                    sw.WriteLine(" INSULAT        " & getProperty(RouteFeat, "IJRteInsulation", "Thickness", 1000, 0))
                    sw.WriteLine(" MEDTEMP        " & getProperty(pPiperun, "IJProcessDataInfo", "DesignMaxTemp", 1, -273.15))
                    sw.WriteLine(" SURRTEMP       ")
                    sw.WriteLine(" PIPECENTERX    " & OutDouble(oDesignSupport.SupportPosition.X, 1000.0))
                    sw.WriteLine(" PIPECENTERY    " & OutDouble(oDesignSupport.SupportPosition.Y, 1000.0))
                    sw.WriteLine(" PIPECENTERZ    " & OutDouble(oDesignSupport.SupportPosition.Z, 1000.0))
                    sw.WriteLine(" FLOWDIRECTION  " & CStr(pPiperun.FlowDirection))
                    sw.WriteLine(" PIPEANGLE-X    ")
                    sw.WriteLine(" PIPEANGLE-Y    ")
                    ' Each component of the unit direction is formatted to three decimals, for
                    ' example a direction along X gives "1.000 0.000 0.000".
                    sw.WriteLine(" PIPEORIENT     " & OutDouble(oDir.X, 1) & " " & OutDouble(oDir.Y, 1) & " " & OutDouble(oDir.Z, 1))
                    sw.WriteLine(" VERTIKALDIR_UP " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "VERTIKALDIR_UP", 1, 0))
                    sw.WriteLine("END PIPE-DATA")

                    sw.WriteLine("BEGIN REQUIRED-DATA")
                    sw.WriteLine(" FORCE_NORMAL   " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "FORCE_NORMAL", 1, 0))
                    sw.WriteLine(" FORCE_ALL      " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "FORCE_ALL", 1, 0))
                    sw.WriteLine(" Z_STATLOAD     " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "Z_STATLOAD", 1, 0))
                    sw.WriteLine(" DYNFORCE       " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "DYNFORCE", 1, 0))
                    sw.WriteLine(" MOV_NORMAL     " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "MOV_NORMAL", 1, 0))
                    sw.WriteLine(" MOV_ALL        " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "MOV_ALL", 1, 0))
                    sw.WriteLine(" MOV_HANGER     " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "MOV_HANGER", 1, 0))
                    sw.WriteLine(" Z_TEST_LOAD    " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "Z_TEST_LOAD", 1, 0))
                    sw.WriteLine("END REQUIRED-DATA")

                    sw.WriteLine("BEGIN STEEL-DATA")
                    ' Without supporting steel the section stays empty between its BEGIN and END
                    ' lines.
                    If iCount > 0 Then
                        Dim oLeft1 As Position = Nothing
                        Dim oRight1 As Position = Nothing
                        ' Raw end points of the first member, written as BW1Start and BW1End. They
                        ' are separate from the nine key-point edges computed next.
                        pStruct(0).GetEndPoints(oLeft1, oRight1)

                        Dim sp1(9) As Position
                        Dim ep1(9) As Position
                        Dim sSect As String = ""

                        ' Fills sp1 and ep1 at indices 1 to 9; index 0 is never set or read.
                        getStructureEnds(pStruct(0), sp1, ep1)
                        ' The last argument is True whenever there are two members or projection
                        ' is turned off. In that case ComputePoints2 tries the Z-ordered edge
                        ' search before falling back to plane projection.
                        ComputePoints2(oDesignSupport.SupportPosition.X, oDesignSupport.SupportPosition.Y, oDesignSupport.SupportPosition.Z, sp1, ep1, BA1X, BA1Y, BA1Z, BA2X, BA2Y, BA2Z, bHOR, sSect, iCount > 1 Or Not gParameters.UseProjection)
                        sw.WriteLine(" Ba1X " & OutDouble(BA1X, 1000))
                        sw.WriteLine(" Ba1Y " & OutDouble(BA1Y, 1000))
                        sw.WriteLine(" Ba1Z " & OutDouble(BA1Z, 1000))
                        sw.WriteLine(" BW1X ")
                        sw.WriteLine(" BW1Y ")
                        sw.WriteLine(" BS1  " & CType(pStruct(0), ProfilePart).SectionName)
                        sw.WriteLine(" BK1  " & CStr(pStruct(0).CardinalPoint))
                        ' Beta angle is converted from radians to degrees, so π/2 is written as
                        ' 90.000.
                        sw.WriteLine(" BA1  " & OutDouble(pStruct(0).BetaAngle, 180 / Math.PI))
                        sw.WriteLine(" BSP1 ")
                        sw.WriteLine(" BW1Start " & OutDouble(oLeft1.X, 1000) & " " & OutDouble(oLeft1.Y, 1000) & " " & OutDouble(oLeft1.Z, 1000))
                        sw.WriteLine(" BW1End   " & OutDouble(oRight1.X, 1000) & " " & OutDouble(oRight1.Y, 1000) & " " & OutDouble(oRight1.Z, 1000))
                        For i As Integer = 1 To 9
                            sw.WriteLine(" BW1CP" & i & "Start " & OutDouble(sp1(i).X, 1000) & " " & OutDouble(sp1(i).Y, 1000) & " " & OutDouble(sp1(i).Z, 1000))
                            sw.WriteLine(" BW1CP" & i & "End   " & OutDouble(ep1(i).X, 1000) & " " & OutDouble(ep1(i).Y, 1000) & " " & OutDouble(ep1(i).Z, 1000))
                        Next

                        ' Second member: sp1, ep1 and the BA variables are overwritten. After this
                        ' block BA1Z holds the second member's value, and the CAD list below reads
                        ' it.
                        If (iCount > 1) Then
                            Dim oLeft2 As Position = Nothing
                            Dim oRight2 As Position = Nothing
                            pStruct(1).GetEndPoints(oLeft2, oRight2)
                            getStructureEnds(pStruct(1), sp1, ep1)

                            ComputePoints2(oDesignSupport.SupportPosition.X, oDesignSupport.SupportPosition.Y, oDesignSupport.SupportPosition.Z, sp1, ep1, BA1X, BA1Y, BA1Z, BA2X, BA2Y, BA2Z, bHOR, sSect, iCount > 1 Or Not gParameters.UseProjection)
                            ' The Ba2 lines take the first base point returned for the second
                            ' member, which arrives through the same BA1 variables.
                            sw.WriteLine(" Ba2X " & OutDouble(BA1X, 1000))
                            sw.WriteLine(" Ba2Y " & OutDouble(BA1Y, 1000))
                            sw.WriteLine(" Ba2Z " & OutDouble(BA1Z, 1000))
                            sw.WriteLine(" BW2X ")
                            sw.WriteLine(" BW2Y ")
                            sw.WriteLine(" BS2  " & CType(pStruct(1), ProfilePart).SectionName)
                            sw.WriteLine(" BK2  " & CStr(pStruct(1).CardinalPoint))

                            sw.WriteLine(" BA2  " & OutDouble(pStruct(1).BetaAngle, 180 / Math.PI))
                            sw.WriteLine(" BSP2 ")
                            sw.WriteLine(" BW2Start " & OutDouble(oLeft2.X, 1000) & " " & OutDouble(oLeft2.Y, 1000) & " " & OutDouble(oLeft2.Z, 1000))
                            sw.WriteLine(" BW2End   " & OutDouble(oRight2.X, 1000) & " " & OutDouble(oRight2.Y, 1000) & " " & OutDouble(oRight2.Z, 1000))
                            For i As Integer = 1 To 9
                                sw.WriteLine(" BW2CP" & i & "Start " & OutDouble(sp1(i).X, 1000) & " " & OutDouble(sp1(i).Y, 1000) & " " & OutDouble(sp1(i).Z, 1000))
                                sw.WriteLine(" BW2CP" & i & "End   " & OutDouble(ep1(i).X, 1000) & " " & OutDouble(ep1(i).Y, 1000) & " " & OutDouble(ep1(i).Z, 1000))
                            Next
                        End If
                    End If
                    sw.WriteLine("END STEEL-DATA")
                    sw.WriteLine("BEGIN SECONDARY_STEEL-DATA")
                    sw.WriteLine(" STEEL_COUNT   0")
                    sw.WriteLine("END SECONDARY_STEEL-DATA")

                    sw.WriteLine("BEGIN REST-DATA")
                    ' REST-DATA repeats several support attributes under different keys, but only
                    ' when the assembly has children.
                    If oDesignSupport.AssemblyChildren.Count > 0 Then
                        sw.WriteLine(" BLOCKPOS      ")
                        sw.WriteLine(" DTEMP         " & getProperty(pPiperun, "IJProcessDataInfo", "DesignMaxTemp", 1, -273.15))
                        sw.WriteLine(" DYNLOADS      " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "DYNFORCE", 1, 0))
                        sw.WriteLine(" HANGTYPE      " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "RH_TYP", 1, 0))
                        sw.WriteLine(" LOADTYPE      " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "LOAD_TYPE", 1, 0))
                        sw.WriteLine(" MAXFORCES     " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "FORCE_ALL", 1, 0))
                        sw.WriteLine(" MAXMOVES      " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "MOV_ALL", 1, 0))
                        sw.WriteLine(" MAXTRAVEL     " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "MOV_HANGER", 1, 0))
                        sw.WriteLine(" OPFORCES      " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "FORCE_NORMAL", 1, 0))
                        sw.WriteLine(" OPMOVES       " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "MOV_NORMAL", 1, 0))
                        sw.WriteLine(" SKEWPULL      ")
                        sw.WriteLine(" SRATE         ")
                        sw.WriteLine(" STATLOAD      " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "Z_STATLOAD", 1, 0))
                        sw.WriteLine(" TESTLOAD      " & getProperty(oDesignSupport, "IJUAHgrDesignSupp", "Z_TEST_LOAD", 1, 0))
                    End If
                    sw.WriteLine("END REST-DATA")
                    sw.WriteLine("BEGIN PARTS-LIST")
                    ' Item1 is the rounded top Z used as sort key, and Item3 is the group's index
                    ' into iAnzahl. Item3 is needed because sorting reorders lList but not
                    ' iAnzahl.
                    Dim lList As New List(Of Tuple(Of Integer, String, Integer)) 'iOrder, Description, Lfdnr
                    ' iAnzahl starts with one slot (index 0) and grows with ReDim Preserve each
                    ' time a new description group is added.
                    Dim lCount = 0
                    Dim iAnzahl(lCount) As Integer
                    For Each oItem As SupportComponent In oDesignSupport.AssemblyChildren
                        ' The first child always opens group 0. Its rounded top Z becomes the
                        ' group's sort key, and later members of that group do not change the key.
                        If lCount <= 0 Then
                            iAnzahl(lCount) = 1
                            lList.Add(Tuple.Create(CInt(OutDouble(oItem.Range.High.Z, 1)), oItem.BOMDescription, lCount))
                            lCount = lCount + 1
                        Else
                            Dim bNotFound As Boolean = True
                            Dim i As Integer = 0
                            ' Linear search over the existing groups, comparing descriptions
                            ' without regard to case. If no group matches after the last one, a
                            ' new group is appended with index i, which equals the old lCount.
                            Do
                                If String.Compare(oItem.BOMDescription, lList(i).Item2, True) = 0 Then
                                    iAnzahl(i) += 1
                                    bNotFound = False
                                Else
                                    i += 1
                                    If i >= lCount Then
                                        lList.Add(Tuple.Create(CInt(OutDouble(oItem.Range.High.Z, 1)), oItem.BOMDescription, i))
                                        lCount += 1
                                        ReDim Preserve iAnzahl(lCount - 1)
                                        iAnzahl(i) = 1
                                        bNotFound = False
                                    End If
                                End If
                            Loop While bNotFound
                        End If
                    Next
                    ' COUNT is the number of distinct descriptions, not the number of children.
                    ' For example, three children "A", "a" and "B" give COUNT 2, with quantities 2
                    ' and 1.
                    sw.WriteLine(" COUNT  " & lCount)
                    If lCount > 0 Then
                        ' Sorted ascending, then written from the end, so PART 1 is the highest
                        ' group. The loop counts lCount down to 0.
                        lList = lList.OrderBy(Function(i) i.Item1).ToList
                        Dim iNumber As Integer = 1
                        Do
                            ' Each line reads number ; quantity ; description. The quantity is
                            ' looked up through Item3, because the sort does not reorder iAnzahl.
                            sw.WriteLine(" PART   " & iNumber & " ; " & iAnzahl(lList(lCount - 1).Item3) & " ; " & lList(lCount - 1).Item2 & " ;  ")
                            lCount -= 1
                            iNumber += 1
                        Loop While lCount > 0
                    End If
                    sw.WriteLine("END PARTS-LIST")

                    sw.WriteLine("BEGIN CAD-OBJECTS-LIST")
                    ' Items are kept only when their description does not start with "ZMM". Top
                    ' and bottom Z are rounded with factor 1, so they stay in model units, unlike
                    ' the ×1000 values elsewhere.
                    Dim oCAD As New List(Of Tuple(Of Integer, String, Integer, Integer)) 'iOrder, Description, Top, Bottom
                    lCount = 0
                    For Each oItem As SupportComponent In oDesignSupport.AssemblyChildren
                        If Left(oItem.BOMDescription, 3) <> "ZMM" Then
                            oCAD.Add(Tuple.Create(CInt(OutDouble(oItem.Range.High.Z, 1)), oItem.BOMDescription, CInt(OutDouble(oItem.Range.High.Z, 1)), CInt(OutDouble(oItem.Range.Low.Z, 1))))
                            lCount = lCount + 1
                        End If
                    Next
                    sw.WriteLine(" COUNT         " & lCount)
                    If lCount > 0 Then
                        oCAD = oCAD.OrderBy(Function(i) i.Item1).ToList
                        ' iz1 starts as the support's own Z, rounded.
                        Dim iz1 As Integer = CInt(OutDouble(oDesignSupport.SupportPosition.Z, 1))
                        Dim iz2 As Integer = 0
                        ' Without steel, iz2 is the bottom of the highest item when that bottom
                        ' lies below the support; otherwise it is the bottom of the lowest item.
                        ' With steel it is the rounded BA1Z from the last ComputePoints2 call.
                        If iCount = 0 Then
                            If oCAD(lCount - 1).Item4 < iz1 Then iz2 = oCAD(lCount - 1).Item4 Else iz2 = oCAD(0).Item4
                        Else
                            iz2 = CInt(OutDouble(BA1Z, 1))
                        End If
                        ' The swap keeps iz1 ≥ iz2, so the topmost object always gets the higher
                        ' level.
                        If iz2 > iz1 Then
                            Dim idummy As Integer = iz1
                            iz1 = iz2
                            iz2 = idummy
                        End If

                        Dim iNumber As Integer = 1
                        ' Objects are written from highest top to lowest. The first gets iz1, the
                        ' last gets iz2 and any in between get 0. With a single object only the
                        ' first branch runs, so iz2 is never written.
                        Do
                            If iNumber = 1 Then
                                sw.WriteLine(" OBJECT   " & iNumber & " ; 0 ; " & oCAD(lCount - 1).Item1 & " ; " & iz1)
                            ElseIf lCount = 1 Then
                                sw.WriteLine(" OBJECT   " & iNumber & " ; 0 ; " & oCAD(lCount - 1).Item1 & " ; " & iz2)
                            Else
                                sw.WriteLine(" OBJECT   " & iNumber & " ; 0 ; " & oCAD(lCount - 1).Item1 & " ; 0")
                            End If
                            lCount -= 1
                            iNumber += 1
                        Loop While lCount > 0
                    End If
                    sw.WriteLine("END CAD-OBJECTS-LIST")

                End Using
            End If
        Catch ex As Exception
            ' Any failure, including a missing RouteFeat or a failed cast of a member to
            ' ProfilePart, ends here and becomes the returned message.
            sMsg = gFrmLog.ExceptionHandler(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Formats with three decimals in the invariant culture and strips the group separators. For
    ''' example, 1234.5678 with factor 1000 gives "1,234,567.800", which becomes "1234567.800".
    ''' </summary>
    Private Function OutDouble(d As Double, factor As Double) As String
        Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0:N3}", d * factor).Replace(",", "")
    End Function
    ''' <summary>
    ''' Unscaled three-decimal coordinates separated by spaces, used only for debug output.
    ''' </summary>
    Private Function OutPos(oP As Position) As String
        Return OutDouble(oP.X, 1) & " " & OutDouble(oP.Y, 1) & " " & OutDouble(oP.Z, 1)
    End Function

    ''' <summary>
    ''' Computes two base points on the member's section surfaces facing the support, and reports
    ''' horizontal or vertical and whether the near edges belong to the web or the flange.
    ''' StartPoints and EndPoints must be filled at indices 1 to 9, as getStructureEnds does.
    ''' </summary>
    Public Sub ComputePoints2(px As Double, py As Double, pz As Double, StartPoints() As Position, EndPoints() As Position, ByRef xB2 As Double, ByRef yB2 As Double, ByRef zB2 As Double, ByRef xB2M As Double, ByRef yB2M As Double, ByRef zB2M As Double, ByRef bHorizontal As Boolean, ByRef sWEBFLANGE As String, bMultiple As Boolean) 'Where px, py and pz are the coordinates of the support location by which the 2 Baseline points (xB2, yp2 and xB2M, yB2M) shall be computed.
        Dim iStart As Long
        Dim iEnd As Long

        '1) Findet die beiden nächstliegenden Seiten eines Profils; d.h. bei einem I-Träger WEB und eine Seite eines Flansches; bei einem T-Profil eine Seite des Flansches.
        Dim dOx1 As Double = Math.Abs(StartPoints(1).X - EndPoints(1).X)
        Dim dOx2 As Double = Math.Abs(StartPoints(1).Y - EndPoints(1).Y)
        Dim dOx3 As Double = Math.Abs(StartPoints(1).Z - EndPoints(1).Z)
        ' Orientation is judged from the extent of edge 1 alone. The member counts as vertical
        ' only when its Z extent exceeds both its X and its Y extent.
        If dOx3 > dOx1 And dOx3 > dOx2 Then
            bHorizontal = False
        Else
            bHorizontal = True
            ' A horizontal result with a Z extent above EPSILON still counts as horizontal, but a
            ' warning is logged.
            If dOx3 > gParameters.EPSILON Then gFrmLog.Output("Structural Element is not horizontal!", FrmLog.ErrorStates.ES_Warning, "")
        End If

        'Support als Punkt
        Dim SupportPoint As New Position
        ' SupportPoint is changed in place by ProjectPtOnPlane further down.
        SupportPoint.Set(px, py, pz)

        Dim iVerz As Long = 0

        ' iVerz is 1 when the support lies below edge 1's start and −1 when it lies above. If any
        ' other edge start lies on the other side, bMultiple is cleared and the plane-projection
        ' path runs instead.
        If bMultiple Then

            If pz < StartPoints(1).Z Then
                iVerz = 1
            Else
                iVerz = -1
            End If
            For iTest As Integer = 2 To 9
                If pz < StartPoints(iTest).Z Then
                    If iVerz = -1 Then
                        bMultiple = False
                        Exit For
                    End If
                Else
                    If iVerz = 1 Then
                        bMultiple = False
                        Exit For
                    End If
                End If
            Next
        End If

        If bMultiple Then

            'Find closest and 2nd closest edge in the crossection
            Dim minDist As Double = 1.0E+20

            ' Index 0 marks "no second candidate yet", so the first replaced minimum is carried
            ' into the second slot.
            Dim iminDist1 As Long = 0
            Dim minDistZ2 As Double = 1.0E+20
            Dim iminDistZ2 As Long = 0

            Dim newDist As Double
            ' Picks the two start points nearest to the support in Z: the lowest when the support
            ' lies below the section (iVerz 1), the highest when it lies above (iVerz -1).
            For i As Integer = 1 To 9
                ' Multiplying by iVerz turns "highest Z" into "smallest value" when the support is
                ' above, so one minimum search serves both sides.
                newDist = StartPoints(i).Z * iVerz
                If newDist < minDist Then
                    ' When a new nearest is found, the old nearest moves into the second slot if
                    ' that slot is empty or holds a worse value. Otherwise a value that beats only
                    ' the second slot replaces it.
                    If iminDistZ2 = 0 Then
                        iminDistZ2 = iminDist1
                        minDistZ2 = minDist
                    Else
                        If minDist < minDistZ2 Then
                            iminDistZ2 = iminDist1
                            minDistZ2 = minDist
                        End If
                    End If
                    minDist = newDist
                    iminDist1 = i
                Else
                    If newDist < minDistZ2 Then
                        minDistZ2 = newDist
                        iminDistZ2 = i
                    End If
                End If
            Next

            ' The two nearest indices are mapped to a pair of opposite edges: iStart faces the
            ' support and iEnd lies on the far side.
            sWEBFLANGE = getWebFlange(iminDist1, iminDistZ2, iStart, iEnd)

            'Find closest point at cloest edge

            Dim oV4 As New Position
            oV4.Set(SupportPoint.X, SupportPoint.Y, SupportPoint.Z)

            Dim oV2 As New Position
            oV2.Set(StartPoints(iStart).X, StartPoints(iStart).Y, StartPoints(iStart).Z)

            Dim oV3 As New Position
            oV3.Set(EndPoints(iStart).X, EndPoints(iStart).Y, EndPoints(iStart).Z)

            Dim p1 As Position = Nothing
            ' The first base point is the perpendicular foot of the support on the iStart edge
            ' line. The line is not clamped to the member's ends.
            FussPunkt(p1, oV4, oV2, oV3)
            p1.Get(xB2, yB2, zB2)

            oV2 = New Position
            oV2.Set(StartPoints(iEnd).X, StartPoints(iEnd).Y, StartPoints(iEnd).Z)

            oV3 = New Position
            oV3.Set(EndPoints(iEnd).X, EndPoints(iEnd).Y, EndPoints(iEnd).Z)
            Dim p2 As Position = Nothing
            ' The second base point is the foot on the opposite edge, after which the method exits
            ' so the projection path below is skipped.
            FussPunkt(p2, oV4, oV2, oV3)
            p2.Get(xB2M, yB2M, zB2M)
            Exit Sub
        End If

        Dim Dist1 As Double = 1.0E+20
        Dim iDist1 As Long = 0

        Dim MinDist2 As Double = 1.0E+20
        Dim iMinDist2 As Long = 0

        Dim dDist2 As Double = 0
        Dim iDist2 As Long = 0
        Dim dDist2b As Double = 0
        Dim iDist2b As Long = 0


        ' For each edge this tracks the nearest and second-nearest lines to the support, and also
        ' the farthest and second-farthest, using the same slot-shifting scheme as above.
        For i As Integer = 1 To 9
            Dim nDist As Double = distPointLine(SupportPoint, StartPoints(i), EndPoints(i)) 'Distance from Support to Edges
            'Dist1 will be the shortest distance
            If nDist < Dist1 Then
                ' On the first pass iDist1 is 0, so iMinDist2 becomes 0 with distance 1E+20 and
                ' stays open for the next candidate.
                If iMinDist2 = 0 Then
                    iMinDist2 = iDist1
                    MinDist2 = Dist1
                Else
                    If Dist1 < MinDist2 Then
                        iMinDist2 = iDist1
                        MinDist2 = Dist1

                    End If
                End If
                Dist1 = nDist
                iDist1 = i
            Else
                If nDist < MinDist2 Then
                    MinDist2 = nDist
                    iMinDist2 = i
                End If
            End If
            'Test For Furthest Point of Edge 
            If nDist > dDist2 Then
                ' Mirrors the nearest tracking: dDist2 starts at 0 and holds the largest distance,
                ' and dDist2b holds the runner-up.
                If iDist2b = 0 Then
                    iDist2b = iDist2
                    dDist2b = dDist2
                Else
                    If dDist2 > dDist2b Then
                        iDist2b = iDist2
                        dDist2b = dDist2
                    End If
                End If
                dDist2 = nDist
                iDist2 = i
            Else
                If nDist > dDist2b Then
                    dDist2b = nDist
                    iDist2b = i
                End If
            End If


        Next

        ' Here getWebFlange supplies only the label; both base points below come from the distance
        ' ranking.
        sWEBFLANGE = getWebFlange(iDist1, iMinDist2, iStart, iEnd)

        ' The plane contains the nearest edge's direction and the offset to the second-nearest
        ' edge's start. Its normal is the cross product of the two, normalised to length 1.
        Dim Dir As Vector = EndPoints(iDist1).Subtract(StartPoints(iDist1))
        Dim vk As Vector = StartPoints(iMinDist2).Subtract(StartPoints(iDist1))

        Dim Ov1 As Vector = Dir.Cross(vk)
        Ov1.Length = 1

        ' Dir is reused to carry the nearest edge's start point as the plane's reference point.
        Dir.Set(StartPoints(iDist1).X, StartPoints(iDist1).Y, StartPoints(iDist1).Z)

        ' Projects the support onto that plane and replaces SupportPoint with the result, giving
        ' the first base point.
        ProjectPtOnPlane(Ov1, Dir, SupportPoint)
        SupportPoint.Get(xB2, yB2, zB2)

        Dir = EndPoints(iDist2).Subtract(StartPoints(iDist2))
        vk = StartPoints(iDist2b).Subtract(StartPoints(iDist2))

        Ov1 = Dir.Cross(vk)
        Ov1.Length = 1

        Dir.Set(StartPoints(iDist2).X, StartPoints(iDist2).Y, StartPoints(iDist2).Z)

        ' The second plane runs through the farthest pair of edges. The point projected onto it is
        ' SupportPoint as already moved onto the first plane.
        ProjectPtOnPlane(Ov1, Dir, SupportPoint)
        SupportPoint.Get(xB2M, yB2M, zB2M)
    End Sub
    ''' <summary>
    ''' Maps two edge indices to a pair of opposite edges and a label. The checks run in a fixed
    ''' order: 2, 8, 4, 6, then both below 4, both above 6, then 1 or 7. For example, 3 and 9 match
    ''' none of the earlier tests and give WEB with 6 and 4.
    ''' </summary>
    Private Function getWebFlange(iPos As Long, iPos2 As Long, ByRef iCenter As Long, ByRef iCenter2 As Long) As String
        If iPos = 2 Or iPos2 = 2 Then
            getWebFlange = "FLANGE"
            iCenter = 2
            iCenter2 = 8
        ElseIf iPos = 8 Or iPos2 = 8 Then
            getWebFlange = "FLANGE"
            iCenter = 8
            iCenter2 = 2
        ElseIf iPos = 4 Or iPos2 = 4 Then
            getWebFlange = "WEB"
            iCenter = 4
            iCenter2 = 6
        ElseIf iPos = 6 Or iPos2 = 6 Then
            getWebFlange = "WEB"
            iCenter = 6
            iCenter2 = 4
        ElseIf iPos < 4 And iPos2 < 4 Then
            getWebFlange = "FLANGE"
            iCenter = 2
            iCenter2 = 8
        ElseIf iPos > 6 And iPos2 > 6 Then
            getWebFlange = "FLANGE"
            iCenter = 8
            iCenter2 = 2
        ElseIf iPos = 1 Or iPos = 7 Or iPos2 = 1 Or iPos2 = 7 Then
            getWebFlange = "WEB"
            iCenter = 4
            iCenter2 = 6
        Else
            getWebFlange = "WEB"
            iCenter = 6
            iCenter2 = 4
        End If
    End Function
    ''' <summary>
    ''' Distance from P0 to the infinite line through P1 and P2, computed as the magnitude of the
    ''' cross product divided by the length of P2−P1.
    ''' </summary>
    Public Function distPointLine(P0 As Position, P1 As Position, P2 As Position) As Double

        Dim u As New Vector
        u.X = P2.X - P1.X
        u.Y = P2.Y - P1.Y
        u.Z = P2.Z - P1.Z
        Dim norm2 As Double = u.X * u.X + u.Y * u.Y + u.Z * u.Z

        ' norm2 is the squared length, so the test compares squared length with EPSILON. Such a
        ' degenerate line returns 0.
        If norm2 < gParameters.EPSILON Then
            Return 0
        End If

        ' Worked example: P1=(0,0,0), P2=(2,0,0) and P0=(1,3,0) give w1=−6 and w2=w3=0, so the
        ' distance is √(36/4)=3.
        Dim w1 As Double = (P0.X - P1.X) * u.Y - (P0.Y - P1.Y) * u.X
        Dim w2 As Double = (P0.Y - P1.Y) * u.Z - (P0.Z - P1.Z) * u.Y
        Dim w3 As Double = (P0.Z - P1.Z) * u.X - (P0.X - P1.X) * u.Z

        Return Math.Sqrt((w1 * w1 + w2 * w2 + w3 * w3) / norm2)
    End Function
    ''' <summary>
    ''' F receives the foot of the perpendicular from P0 on the infinite line through P1 and P2. The
    ''' function returns 0 on success and −1 when the line is too short, in which case F is P1.
    ''' </summary>
    Public Function FussPunkt(ByRef F As Position, P0 As Position, P1 As Position, P2 As Position) As Long
        'Independent point. Creating line by 2nd and 3rd point (P1, P2). What is the nearest point on this line to coordinates P0.
        'Length of the line:

        Dim V0 As Vector = P1.Subtract(P2)
        ' V0 here is P1−P2, used only for its length; it is reassigned further down.
        Dim dLineLength As Double = V0.Length

        If dLineLength < gParameters.EPSILON Then
            F = P1
            Return -1
        End If

        'Using dot product of P0P1 and P1P2 (angle between P0P1 and P1P2 is 90°). a=P0P1P2/P1P2P1
        Dim dDist As Double = (P0.X - P1.X) * (P2.X - P1.X) + (P0.Y - P1.Y) * (P2.Y - P1.Y) + (P0.Z - P1.Z) * (P2.Z - P1.Z)
        ' The dot product divided by the line length gives the signed distance along the line from
        ' P1. For example, P1=(0,0,0), P2=(4,0,0) and P0=(1,2,0) give 4/4=1, so F=(1,0,0).
        dDist /= dLineLength

        'find p in the line. O0=P0.Add(dDist*P1P2.Normalize)
        V0 = P2.Subtract(P1)
        ' Normalising first and then setting the length to dDist yields the offset from P1 to the
        ' foot.
        V0.Length = 1.0
        V0.Length = dDist
        F = P1.Offset(V0)

        Return 0
    End Function
    ''' <summary>
    ''' Distance from P0 to the finite segment P1–P2. Fuss receives the foot on the infinite line,
    ''' and inside tells whether that foot lies within the segment.
    ''' </summary>
    Public Function distPointStrecke(P0 As Position, P1 As Position, P2 As Position, ByRef Fuss As Position, ByRef inside As Boolean) As Double
        Dim Foot As Position = Nothing
        Dim l1 As Long = FussPunkt(Foot, P0, P1, P2)
        Fuss = Foot
        inside = True

        If l1 < 0 Then
            Dim dDistStart As Double = P1.Subtract(P0).Length
            inside = False
            Return dDistStart
        End If

        Dim dDist2 As Double = P1.Subtract(P2).Length
        Dim dDist1 As Double = P1.Subtract(Foot).Length
        Dim dDist3 As Double = Foot.Subtract(P2).Length

        ' The foot lies within the segment when neither of its distances to the ends exceeds the
        ' segment length. In that case the perpendicular distance is the answer.
        If dDist1 <= dDist2 And dDist3 <= dDist2 Then
            'calculate the distance between the point P0 and the infinite line
            Return distPointLine(P0, P1, P2)
        End If

        ' Otherwise the result is the distance to the nearer end point, and inside is False.
        inside = False
        dDist1 = P0.Subtract(P1).Length
        dDist3 = P0.Subtract(P2).Length
        If dDist1 < dDist3 Then
            Return dDist1
        Else
            Return dDist3
        End If
    End Function
    ''' <summary>
    ''' Moves pt onto the plane through ref_pt with normal u, by subtracting (u·(pt−ref_pt))·u. This
    ''' is exact only for a unit u, which both callers ensure by setting Length to 1.
    ''' </summary>
    Private Sub ProjectPtOnPlane(u As Vector, ref_pt As Vector, ByRef pt As Position)
        ' vector from the reference point to given point
        Dim dX0 As Double
        Dim dY0 As Double
        Dim dZ0 As Double
        Dim dist As Double
        Dim V0 As New Vector
        Dim P1 As New Position
        Dim V1 As New Vector

        ' A point within 0.0001 of the reference point on every axis is left unchanged.
        If (Not IsVecEqualTol(pt, ref_pt, 0.0001)) Then
            V0.Set((pt.X - ref_pt.X), (pt.Y - ref_pt.Y), (pt.Z - ref_pt.Z))
            ' compute distance to plane from given point using dot product
            ' distance to plane =  u dot PQ1
            dist = V0.Dot(u)
            dX0 = u.X * dist

            dY0 = u.Y * dist

            dZ0 = u.Z * dist

            ' compute projected point
            V1.Set(dX0, dY0, dZ0)
            P1.Set((pt.X - V1.X), (pt.Y - V1.Y), (pt.Z - V1.Z))
            ' pt is ByRef, so the caller's variable now refers to the new projected Position.
            pt = P1
        End If

        V0 = Nothing
        P1 = Nothing
        V1 = Nothing
    End Sub
    ''' <summary>
    ''' Compares a Position with a Vector that holds a point, axis by axis, each within toler.
    ''' </summary>
    Public Function IsVecEqualTol(vec1 As Position, vec2 As Vector, toler As Double) As Boolean
        If (Math.Abs(vec1.X - vec2.X) <= toler) And (Math.Abs(vec1.Y - vec2.Y) <= toler) And (Math.Abs(vec1.Z - vec2.Z) <= toler) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Builds nine parallel edge lines along the member, one per key point 1 to 9 of its section.
    ''' Index 0 of both arrays is left untouched. Dir, oV and Quer are returned as the unit axis,
    ''' the unit orientation vector and their unit cross product.
    ''' </summary>
    Public Sub getStructureEnds(pMember As MemberPart, StartPoints() As Position, EndPoints() As Position, Optional ByRef Dir As Vector = Nothing, Optional ByRef oV As Vector = Nothing, Optional ByRef Quer As Vector = Nothing)
        Dir = New Vector
        oV = New Vector
        Quer = New Vector

        Dim o1 As New Position
        Dim o2 As New Position
        pMember.GetEndPoints(o1, o2)

        ' Unit member axis from the first end point to the second.
        Dir.Set(o2.X - o1.X, o2.Y - o1.Y, o2.Z - o1.Z)
        Dir.Length = 1

        oV = New Vector(pMember.OrientationVector)
        oV.Length = 1

        'Quer vector pointing to the other end (a positive rotation of vector Dir)
        Quer = Dir.Cross(oV)
        ' Quer is Dir×oV, normalised, and together with oV it spans the section plane.
        Quer.Length = 1

        Dim iKeyPoint As Long = pMember.CardinalPoint

        Dim dCoord1 As Double
        Dim dCoord2 As Double
        Dim oQuer As Vector
        Dim oOv As Vector
        ' The member's end points lie on its own cardinal point. Shifting them by the negated
        ' coordinates of that key point moves them to the section origin, from which every key
        ' point is then offset.
        pMember.GetKeyPointCoordinates(iKeyPoint, dCoord1, dCoord2)
        oQuer = New Vector(Quer)
        oQuer = vec_Scale(oQuer, -dCoord1)
        oOv = New Vector(oV)
        oOv = vec_Scale(oOv, -dCoord2)
        o1 = o1.Offset(oQuer)
        o1 = o1.Offset(oOv)
        o2 = o2.Offset(oQuer)
        o2 = o2.Offset(oOv)

        ' Each edge runs from o1 to o2, shifted by the key point's first coordinate along Quer and
        ' its second along oV.
        For i As Long = 1 To 9
            pMember.GetKeyPointCoordinates(i, dCoord1, dCoord2)

            oQuer = New Vector(Quer)
            oQuer.Length = 1
            oQuer = vec_Scale(oQuer, dCoord1)

            oOv = New Vector(oV)
            oOv = vec_Scale(oOv, dCoord2)

            StartPoints(i) = o1.Offset(oQuer)
            StartPoints(i) = StartPoints(i).Offset(oOv)

            EndPoints(i) = o2.Offset(oQuer)
            EndPoints(i) = EndPoints(i).Offset(oOv)
        Next
        ' At debug level the nine start points are logged first, then the nine end points.
        If gFrmLog.ShowLevel(FrmLog.ErrorStates.ES_Debug) Then
            gFrmLog.Output("Start-end of structure", FrmLog.ErrorStates.ES_Debug, "")
            Dim oStr As New System.Text.StringBuilder
            For i As Long = 1 To 9
                oStr.AppendLine(OutPos(StartPoints(i)))
            Next
            For i As Long = 1 To 9
                oStr.AppendLine(OutPos(EndPoints(i)))
            Next
            gFrmLog.Output(oStr.ToString, FrmLog.ErrorStates.ES_Debug, "")
        End If
    End Sub

    ''' <summary>
    ''' Returns a copy of oVec resized to a length of |dblValue|, reversed when dblValue is
    ''' negative. For example, (3,4,0) with 2 gives (1.2,1.6,0).
    ''' </summary>
    Public Function vec_Scale(oVec As Vector, dblValue As Double) As Vector
        Dim vOut As New Vector(oVec)
        vOut.Length = 1
        vOut.X = vOut.X * dblValue
        vOut.Y = vOut.Y * dblValue
        vOut.Z = vOut.Z * dblValue
        Return vOut
    End Function
End Class
