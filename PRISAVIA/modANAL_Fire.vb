Option Strict Off
Option Explicit On

Imports lorvara_EC_CommonLib.lorvaraEurocodeLibrary.EC_slab_member_check

''' <summary>
''' Fire resistance checks of the normal stage: chkFire to BS 5950 and chkEuroFire to the
''' Eurocodes. Both take the fire loads FIL1/FIL2 and Fire.SLW from calcNSForces, drive the
''' routines of modFIRE by method and deck type, and set Fire.*, ufs.Fire and ufs.mm.
''' </summary>
Partial Module modANAL

    ' Limit on the neutral axis depth over effective depth for the plastic fire moments
    ' (EN 1992-1-1 5.6.2(2)); the bar branches of FireShallow and EuroFireShallow cap it at the
    ' same quarter of the depth.
    Private Const FireXoverD As Single = 0.25

    Public Sub chkFire(ByRef FAIL As Boolean, ByRef FIL1 As Single, ByRef FIL2 As Single, ByRef o1 As Single, ByRef o2 As Single, ByRef res As EC_slab_PIM.pim_results_type)
        On Error GoTo errorhandler
        Dim msag, mhog As Single
        Dim fc As Single = Slab.fcu
        Dim slabdepth As Single = Slab.h
        Dim barpy As Single = Bar.py
        Dim meshpy As Single = Mesh.py
        Dim conc_type As Single = Slab.type
        Dim fr As Single = Fire.prd
        Dim mesh_area As Single = Mesh.A
        Dim bardia As Single = Bar.dia
        Dim barpos As Single = Bar.yr
        Dim cover As Single = Mesh.cover
        ' Continuity is an input of the Eurocode only; under BS 5950 a double or multiple span is
        ' designed as its end span.
        Dim cont As en_SlabContinuity = IIf(SpanType = spanType_index.stSINGLE, en_SlabContinuity.scSingle, en_SlabContinuity.scEnd)

        FAIL = False
        SetFireSpanAndLoads(FIL1, FIL2)

        If Slab.reinfType = reinforcement_type.rtFibre And Fibre.Flag Then
            ' Fibre slabs within the profile's maximum period: moment-curvature analysis.
            FireFibreABF(FAIL, cont)
        Else
            If typeofdeck = typeofdeck_index.Deep_Deck Then
                Fire225(fc, slabdepth, barpy, meshpy, conc_type, fr, mesh_area, bardia, barpos, cover, msag, mhog)
            ElseIf typeofdeck = typeofdeck_index.CF100_Deck Then
                Fire210(fc, slabdepth, barpy, meshpy, conc_type, fr, mesh_area, bardia, barpos, cover, msag, mhog)
            Else
                Dim dd As String = Deck.Name
                Dim deckht As Single = Deck.h
                Dim trug As Single = Deck.st
                Dim bot As Single = Deck.wtr
                Dim ttx As Single = Deck.wcr
                Dim top As Single
                Dim tdeck As Single = Deck.t
                Dim deckpy As Single = FireDeckYield()
                Dim prp As String = FirePropped()
                Dim det As String = IIf(FireDeckDetail() = en_deck_detail.detA, "A", "B")
                ' Simple method: mesh and deck (P056), the bar not counted. Fire engineering: bar in
                ' the ribs; hogging from the mesh only over a continuous support.
                Dim design_option As Single = IIf(Fire.Meth = stSimple, 3, IIf(cont = en_SlabContinuity.scSingle, 1, 2))
                Dim xoverd As Single = FireXoverD
                Dim onceFlag As Integer = 0
                FireShallow(dd, deckht, trug, bot, ttx, top, det, tdeck, fr, conc_type, slabdepth, mesh_area, cover, bardia, barpos, barpy, meshpy, fc, deckpy, prp, design_option, msag, mhog, xoverd, xoverd, onceFlag)
                If lError_Code <> 0 Then
                    FAIL = True
                    Exit Sub
                End If
            End If
            SetFireResistance(msag, mhog, cont)
        End If

        o1 = Fire.Msag
        o2 = Fire.Mhog
        FillFireResults(res)
        Exit Sub
errorhandler:
        FAIL = True
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Sub chkFire: Module: modANAL"
    End Sub

    Public Sub chkEuroFire(ByRef FAIL As Boolean, ByRef FIL1 As Single, ByRef FIL2 As Single, ByRef o1 As Single, ByRef o2 As Single, ByRef res As EC_slab_PIM.pim_results_type)
        On Error GoTo errorhandler
        Dim msag, mhog As Single
        Dim fc As Single = Slab.fck
        Dim slabdepth As Single = Slab.h
        Dim conc_type As Single = Slab.type

        FAIL = False
        SetFireSpanAndLoads(FIL1, FIL2)

        If typeofdeck = typeofdeck_index.Deep_Deck Then
            ' Deep decks: bar in the rib, sagging only.
            EuroFire225(fc, Bar.py, slabdepth, conc_type, Bar.dia, msag)
            mhog = 0
        Else
            ' Bar, mesh + deck (UK NCCI) or fibre + bar by Fire.FireEuroMeth; the fibre method
            ' reads FibreDetails.novoMesh inside.
            Dim dd As String = Deck.Name
            Dim deckht As Single = Deck.h
            Dim trug As Single = Deck.st
            Dim bot As Single = Deck.wtr
            Dim ttx As Single = Deck.wcr
            Dim top As Single
            Dim det As en_deck_detail = FireDeckDetail()
            Dim tdeck As Single = Deck.t
            Dim fr As Single = Fire.prd
            Dim mesh_area As Single = Mesh.A
            Dim cover As Single = Mesh.cover
            Dim bardia As Single = Bar.dia
            Dim barpos As Single = Bar.yr
            Dim barpy As Single = Bar.py
            Dim meshpy As Single = Mesh.py
            Dim deckpy As Single = FireDeckYield()
            Dim prp As String = FirePropped()
            Dim xoverd As Single = FireXoverD
            EuroFireShallow(dd, deckht, trug, bot, ttx, top, det, tdeck, fr, conc_type, slabdepth, mesh_area, cover, bardia, barpos, barpy, meshpy, fc, deckpy, prp, msag, mhog, xoverd, xoverd)
        End If
        SetFireResistance(msag, mhog, Slab.continuity)

        o1 = Fire.Msag
        o2 = Fire.Mhog
        FillFireResults(res)
        Exit Sub
errorhandler:
        FAIL = True
        lError_Code = Err.Number
        lError_Message = Err.Description
        lError_Source = "Sub chkEuroFire: Module: modANAL"
    End Sub

    ''' <summary>
    ''' Effective span, loads and free moment in fire. Fire.SLW and (with additional loads)
    ''' Fire.Ma come from calcNSForces; a uniform load gives Ma = w·Leff²/8.
    ''' </summary>
    Private Sub SetFireSpanAndLoads(ByVal FIL1 As Single, ByVal FIL2 As Single)
        Fire.clearSpan = SPAN - SupWidth / 1000
        Fire.Leff = Math.Max(SPAN - SupWidth / 1000, SPAN - 0.15)
        Fire.ilo = lLoad.ilo
        Fire.ilp = lLoad.ilp
        Fire.Span1 = SPAN1 * 1000
        Fire.Span2 = SPAN2 * 1000
        Fire.total_UDL = Fire.SLW + FIL1 + FIL2
        If NUMALL = 0 And NUMALR = 0 Then
            Fire.Ma = Fire.total_UDL * Fire.Leff ^ 2 / 8
        End If
    End Sub

    ''' <summary>
    ''' Total fire resistance from the sagging and hogging resistances, the unity factor and the
    ''' uplift at the end support of a short span.
    ''' </summary>
    Private Sub SetFireResistance(ByVal msag As Single, ByVal mhog As Single, ByVal cont As en_SlabContinuity)
        Fire.Msag = msag
        Fire.Mhog = mhog
        Fire.Mr = FireTotalResistance(msag, mhog, cont)
        ufs.Fire = Fire.Ma / Fire.Mr
        ufs.mm = ufs.Fire

        If SpanType = spanType_index.stSINGLE Or cont = en_SlabContinuity.scSingle Then
            Fire.upLift = -99
        ElseIf SPAN1 = SPAN2 Or SpanType = spanType_index.Multiple Then
            Fire.upLift = -1
        Else
            ' End reaction of the shorter span with the hogging resistance at the inner support.
            Dim ls As Single = Math.Min(SPAN1, SPAN2)
            Dim reac As Single = Fire.total_UDL * ls / 2 - mhog / ls
            Fire.upLift = IIf(reac >= 0, 0, -reac)
        End If
    End Sub

    ''' <summary>
    ''' The largest free moment the span carries: msag on a single span, msag + mhog with hogging
    ''' at both supports, and on an end span the M0 for which M0 - mhog/2 + mhog²/(16·M0), the
    ''' span moment with mhog at one support, stays within msag.
    ''' </summary>
    Private Function FireTotalResistance(ByVal msag As Single, ByVal mhog As Single, ByVal cont As en_SlabContinuity) As Single
        Select Case cont
            Case en_SlabContinuity.scEnd
                Dim a As Single = msag + mhog / 2
                Return (a + Math.Sqrt(a ^ 2 - mhog ^ 2 / 4)) / 2
            Case en_SlabContinuity.scInternal
                Return msag + mhog
            Case Else
                Return msag
        End Select
    End Function

    ''' <summary>
    ''' BS 5950 fibre slab: runs ABF on the fibre moment-curvature data and derives the unity
    ''' factors of the span (UF1), the support (UF2) and the shear bond.
    ''' </summary>
    Private Sub FireFibreABF(ByRef FAIL As Boolean, ByVal cont As en_SlabContinuity)
        Dim onSimpleSpan As Boolean

        Single_Span = (SpanType = spanType_index.stSINGLE)
        Fire.FibreSpan = Fire.Span1 + Fire.Span2
        ' The same test ABF uses to choose ssdesign, where no support moment is found.
        onSimpleSpan = SpanType = spanType_index.stSINGLE Or Fire.Span1 < 3000 And (Fire.Span1 / Slab.h) < 16 Or Fire.Span2 < 3000 And (Fire.Span2 / Slab.h) < 16

        ABF(FAIL)
        Out_fibre = True

        If Pass Then
            Fire.UF1 = FibreMaxSpanMom / (Min_mom / 1000000.0#)
            Fire.UF2 = IIf(onSimpleSpan, 0, FibreMaxSupMom / (Max_mom / 1000000.0#))
        Else
            ' No equilibrium was found; 2.99 marks the applied moments as N/A in the report.
            Fire.UF1 = 2.99
            Fire.UF2 = 2.99
        End If
        If Not onSimpleSpan Then
            ' ABF reports the shear bond of the continuous slab only.
            Fire.UF_bond = FibreAppliedShear / FibreShearBondCapacity
            FibreBondUnityFactor = Fire.UF_bond
        End If

        Fire.Msag = -Min_mom / 1000000.0#
        Fire.Mhog = Max_mom / 1000000.0#
        Fire.Mr = FireTotalResistance(Fire.Msag, Fire.Mhog, IIf(onSimpleSpan, en_SlabContinuity.scSingle, cont))
        Fire.upLift = IIf(onSimpleSpan, -99, IIf(Fire.Span1 = Fire.Span2, -1, Math.Max(0, -Math.Min(Fire.Ri(1), Fire.Ri(3)))))
        ufs.Fire = Math.Max(Fire.UF1, Fire.UF2)
        ufs.mm = ufs.Fire
    End Sub

    ''' <summary>
    ''' Fire results record: the fire moment and shear of the uniform fire load along Fire.Leff
    ''' against the total fire resistance, one value per station.
    ''' </summary>
    Private Sub FillFireResults(ByVal res As EC_slab_PIM.pim_results_type)
        Dim i As Integer
        Dim x As Double
        res.element_centroid_from_origin.Clear()
        res.M_des.Clear()
        res.V_des.Clear()
        res.M_plRd.Clear()
        For i = 0 To nPoints - 1
            x = Fire.Leff / (nPoints - 1) * i
            res.element_centroid_from_origin.Add(x)
            res.M_des.Add(Fire.total_UDL * x * (Fire.Leff - x) / 2)
            res.V_des.Add(Fire.total_UDL * (Fire.Leff / 2 - x))
            res.M_plRd.Add(CDbl(Fire.Mr))
        Next i
    End Sub

    ''' <summary>
    ''' detA for a re-entrant profile (the opening between crests narrower than the trough),
    ''' detB for a trapezoidal one.
    ''' </summary>
    Private Function FireDeckDetail() As en_deck_detail
        If Deck.st - Deck.wcr < Deck.wtr Then Return en_deck_detail.detA
        Return en_deck_detail.detB
    End Function

    ''' <summary>The deck yield strength used in fire, capped at Deck.pyFireMax when it is set.</summary>
    Private Function FireDeckYield() As Single
        If Deck.pyFireMax > 0 Then Return Math.Min(Deck.py, Deck.pyFireMax)
        Return Deck.py
    End Function

    ''' <summary>"n" (not propped) adds the construction-stage deflection to the slab depth.</summary>
    Private Function FirePropped() As String
        Return IIf(Deck.Prop = 0, "n", "y")
    End Function

End Module
