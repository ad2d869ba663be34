' Computes web crippling strength of a cold-formed section under a concentrated force P and
' combines it with the bending moment M in up to three interaction checks. WebCripCheck first
' fills coefficient tables indexed by web style and a load case from 1 to 16. It then walks every
' element of every part and keeps those that act as webs for the load direction and have no
' material just beyond their bearing corner. For each one it evaluates Pne and writes the results
' into the Check arrays, adds them into SPn, SPa and SQPn, and appends a text trace to strTrace.
' Those sums, together with the moment strengths read from Strength, produce the interaction
' ratios stored in Check.Eq and Check.EqText.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace CFS
Partial Friend Class Section
    ''' <summary>
    ''' Param supplies the spec, load direction, force P, moment M, bearing length N, the Zload and
    ''' Zend distances and the Fastened flag. Every output is written into Check, which is passed
    ''' ByRef and whose arrays are resized here. The method also reads the class state Part, nPart,
    ''' Material and Strength, so these must already hold the section's geometry and strengths
    ''' before the call. It sets strTrace as a side effect.
    ''' </summary>
    Public Sub WebCripCheck(ByVal Param As WebCripParameters, ByRef Check As WebCripCheck)
        'DESCRIPTION:   web crippling check - for P-N
        'PARAMETERS:    N=bearing length, Fast=fastened to web
        'Reference:    eq. 3.4-1 - AISI 1991, 2001-04
        'Reference:    table 3.4-1 - AISI 1991, 2001-04
        Dim I As Short, J As Short
        Dim B As Short, E As Short
        Dim K As Short
        Dim EqNum As Short
        Dim Ang As Single
        Dim Thk As Single
        Dim R As Single
        Dim W As Single
        Dim N As Single
        Dim Fy As Single
        Dim Pne As Single
        Dim Notation As String
        Dim Total As String

        Dim Style As Short
        Dim X0 As Single, Y0 As Single
        Dim X1 As Single, Y1 As Single, X2 As Single, Y2 As Single, X3 As Single, Y3 As Single
        Dim A As Single
        Dim H As Single
        Dim Sinphi As Single
        Dim C1 As Single, C2 As Single, C3 As Single, C4 As Single, C5 As Single, C6 As Single, C7 As Single
        Dim C8 As Single
        Dim Cphi As Single
        Dim Kf As Single
        Dim m As Single
        Dim Cut As Single
        Dim Omega As Single
        Dim Phi As Single
        Dim CF As Single, CG As Single
        Dim Notation2 As String
        Dim WebNotation1 As Boolean
        Dim WebNotation2 As Boolean
        Dim WebNotation3 As Boolean

        ' The first index of each table is the element's web style and the second is the load case
        ' J. Rows 2 to 8 are filled; rows 0 and 1 are never set, because style 1 elements are
        ' skipped. Any cell left unfilled stays 0. A zero Cw routes that case to the older formula
        ' branch further down, so a blank cell does not produce a zero strength. Crmin only drives
        ' the R/t warning flag, and PhiCan replaces Phidef only under IsSpecCan.
        Dim Cw(8, 16) As Single, Crdef(8, 16) As Single
        Dim Cndef(8, 16) As Single
        Dim Chdef(8, 16) As Single
        Dim Omegadef(8, 16) As Single
        Dim Phidef(8, 16) As Single
        Dim PhiCan(8, 16) As Single
        Dim Crmin(8, 16) As Single
        ' The label for each case index J becomes the second half of the Total text shown in
        ' PeText. Index 0 is never set, which is harmless because J always starts at 1.
        Dim Notation1(16) As String
        Dim Notation3 As String

        'Ultimate Strength
        ReDim Check.Pne(1)
        ReDim Check.Pn(1)
        ReDim Check.Pae(1)
        ReDim Check.Pa(1)
        ReDim Check.QPne(1)
        ReDim Check.QPn(1)
        ReDim Check.PeText(1)

        ' The order of these labels follows how J is built below: J = 1, plus 8 when the bearing
        ' is not fastened, plus 4 at the end of an open part, plus 2 when Zload is short, plus 1
        ' when Zend is long. So entries 1 to 8 are the fastened cases and 9 to 16 the unfastened
        ' ones, and each odd/even pair differs only in the Zend term.
        Notation1(1) = "FS-EOF"
        Notation1(2) = "FS-IOF"
        Notation1(3) = "FS-ETF"
        Notation1(4) = "FS-ITF"
        Notation1(5) = "FU-EOF"
        Notation1(6) = "FU-IOF"
        Notation1(7) = "FU-ETF"
        Notation1(8) = "FU-ITF"
        Notation1(9) = "US-EOF"
        Notation1(10) = "US-IOF"
        Notation1(11) = "US-ETF"
        Notation1(12) = "US-ITF"
        Notation1(13) = "UU-EOF"
        Notation1(14) = "UU-IOF"
        Notation1(15) = "UU-ETF"
        Notation1(16) = "UU-ITF"
        ' The style 2 coefficients do not depend on the spec. Every one of the 16 cases is filled,
        ' so style 2 never falls back to the older formulas because of a zero Cw.
        J = 2
        Cw(J, 1) = 4 : Crdef(J, 1) = 0.14 : Cndef(J, 1) = 0.35 : Chdef(J, 1) = 0.02 : Omegadef(J, 1) = 1.75 : Phidef(J, 1) = 0.85
        PhiCan(J, 1) = 0.75 : Crmin(J, 1) = 9
        Cw(J, 2) = 13 : Crdef(J, 2) = 0.23 : Cndef(J, 2) = 0.14 : Chdef(J, 2) = 0.01 : Omegadef(J, 2) = 1.65 : Phidef(J, 2) = 0.9
        PhiCan(J, 2) = 0.8 : Crmin(J, 2) = 5
        Cw(J, 3) = 7.5 : Crdef(J, 3) = 0.08 : Cndef(J, 3) = 0.12 : Chdef(J, 3) = 0.048 : Omegadef(J, 3) = 1.75 : Phidef(J, 3) = 0.85
        PhiCan(J, 3) = 0.75 : Crmin(J, 3) = 12
        Cw(J, 4) = 20 : Crdef(J, 4) = 0.1 : Cndef(J, 4) = 0.08 : Chdef(J, 4) = 0.031 : Omegadef(J, 4) = 1.75 : Phidef(J, 4) = 0.85
        PhiCan(J, 4) = 0.75 : Crmin(J, 4) = 12
        Cw(J, 5) = 4 : Crdef(J, 5) = 0.4 : Cndef(J, 5) = 0.6 : Chdef(J, 5) = 0.03 : Omegadef(J, 5) = 1.8 : Phidef(J, 5) = 0.85
        PhiCan(J, 5) = 0.7 : Crmin(J, 5) = 2
        Cw(J, 6) = 13 : Crdef(J, 6) = 0.32 : Cndef(J, 6) = 0.1 : Chdef(J, 6) = 0.01 : Omegadef(J, 6) = 1.8 : Phidef(J, 6) = 0.85
        PhiCan(J, 6) = 0.7 : Crmin(J, 6) = 1
        Cw(J, 7) = 2 : Crdef(J, 7) = 0.11 : Cndef(J, 7) = 0.37 : Chdef(J, 7) = 0.01 : Omegadef(J, 7) = 2 : Phidef(J, 7) = 0.75
        PhiCan(J, 7) = 0.65 : Crmin(J, 7) = 1
        Cw(J, 8) = 13 : Crdef(J, 8) = 0.47 : Cndef(J, 8) = 0.25 : Chdef(J, 8) = 0.04 : Omegadef(J, 8) = 1.9 : Phidef(J, 8) = 0.8
        PhiCan(J, 8) = 0.65 : Crmin(J, 8) = 1
        Cw(J, 9) = 4 : Crdef(J, 9) = 0.14 : Cndef(J, 9) = 0.35 : Chdef(J, 9) = 0.02 : Omegadef(J, 9) = 1.85 : Phidef(J, 9) = 0.8
        PhiCan(J, 9) = 0.7 : Crmin(J, 9) = 5
        Cw(J, 10) = 13 : Crdef(J, 10) = 0.23 : Cndef(J, 10) = 0.14 : Chdef(J, 10) = 0.01 : Omegadef(J, 10) = 1.65 : Phidef(J, 10) = 0.9
        PhiCan(J, 10) = 0.8 : Crmin(J, 10) = 5
        Cw(J, 11) = 13 : Crdef(J, 11) = 0.32 : Cndef(J, 11) = 0.05 : Chdef(J, 11) = 0.04 : Omegadef(J, 11) = 1.65 : Phidef(J, 11) = 0.9
        PhiCan(J, 11) = 0.8 : Crmin(J, 11) = 3
        Cw(J, 12) = 24 : Crdef(J, 12) = 0.52 : Cndef(J, 12) = 0.15 : Chdef(J, 12) = 0.001 : Omegadef(J, 12) = 1.9 : Phidef(J, 12) = 0.8
        PhiCan(J, 12) = 0.65 : Crmin(J, 12) = 3
        Cw(J, 13) = 4 : Crdef(J, 13) = 0.4 : Cndef(J, 13) = 0.6 : Chdef(J, 13) = 0.03 : Omegadef(J, 13) = 1.8 : Phidef(J, 13) = 0.85
        PhiCan(J, 13) = 0.7 : Crmin(J, 13) = 2
        Cw(J, 14) = 13 : Crdef(J, 14) = 0.32 : Cndef(J, 14) = 0.1 : Chdef(J, 14) = 0.01 : Omegadef(J, 14) = 1.8 : Phidef(J, 14) = 0.85
        PhiCan(J, 14) = 0.7 : Crmin(J, 14) = 1
        Cw(J, 15) = 2 : Crdef(J, 15) = 0.11 : Cndef(J, 15) = 0.37 : Chdef(J, 15) = 0.01 : Omegadef(J, 15) = 2 : Phidef(J, 15) = 0.75
        PhiCan(J, 15) = 0.65 : Crmin(J, 15) = 1
        Cw(J, 16) = 13 : Crdef(J, 16) = 0.47 : Cndef(J, 16) = 0.25 : Chdef(J, 16) = 0.04 : Omegadef(J, 16) = 1.9 : Phidef(J, 16) = 0.8
        PhiCan(J, 16) = 0.65 : Crmin(J, 16) = 1


        ' The style 5 rows are identical, entry for entry, to the style 2 rows above. A change to
        ' one does not carry over to the other, so edits must be made to both.
        J = 5
        Cw(J, 1) = 4 : Crdef(J, 1) = 0.14 : Cndef(J, 1) = 0.35 : Chdef(J, 1) = 0.02 : Omegadef(J, 1) = 1.75 : Phidef(J, 1) = 0.85
        PhiCan(J, 1) = 0.75 : Crmin(J, 1) = 9
        Cw(J, 2) = 13 : Crdef(J, 2) = 0.23 : Cndef(J, 2) = 0.14 : Chdef(J, 2) = 0.01 : Omegadef(J, 2) = 1.65 : Phidef(J, 2) = 0.9
        PhiCan(J, 2) = 0.8 : Crmin(J, 2) = 5
        Cw(J, 3) = 7.5 : Crdef(J, 3) = 0.08 : Cndef(J, 3) = 0.12 : Chdef(J, 3) = 0.048 : Omegadef(J, 3) = 1.75 : Phidef(J, 3) = 0.85
        PhiCan(J, 3) = 0.75 : Crmin(J, 3) = 12
        Cw(J, 4) = 20 : Crdef(J, 4) = 0.1 : Cndef(J, 4) = 0.08 : Chdef(J, 4) = 0.031 : Omegadef(J, 4) = 1.75 : Phidef(J, 4) = 0.85
        PhiCan(J, 4) = 0.75 : Crmin(J, 4) = 12
        Cw(J, 5) = 4 : Crdef(J, 5) = 0.4 : Cndef(J, 5) = 0.6 : Chdef(J, 5) = 0.03 : Omegadef(J, 5) = 1.8 : Phidef(J, 5) = 0.85
        PhiCan(J, 5) = 0.7 : Crmin(J, 5) = 2
        Cw(J, 6) = 13 : Crdef(J, 6) = 0.32 : Cndef(J, 6) = 0.1 : Chdef(J, 6) = 0.01 : Omegadef(J, 6) = 1.8 : Phidef(J, 6) = 0.85
        PhiCan(J, 6) = 0.7 : Crmin(J, 6) = 1
        Cw(J, 7) = 2 : Crdef(J, 7) = 0.11 : Cndef(J, 7) = 0.37 : Chdef(J, 7) = 0.01 : Omegadef(J, 7) = 2 : Phidef(J, 7) = 0.75
        PhiCan(J, 7) = 0.65 : Crmin(J, 7) = 1
        Cw(J, 8) = 13 : Crdef(J, 8) = 0.47 : Cndef(J, 8) = 0.25 : Chdef(J, 8) = 0.04 : Omegadef(J, 8) = 1.9 : Phidef(J, 8) = 0.8
        PhiCan(J, 8) = 0.65 : Crmin(J, 8) = 1
        Cw(J, 9) = 4 : Crdef(J, 9) = 0.14 : Cndef(J, 9) = 0.35 : Chdef(J, 9) = 0.02 : Omegadef(J, 9) = 1.85 : Phidef(J, 9) = 0.8
        PhiCan(J, 9) = 0.7 : Crmin(J, 9) = 5
        Cw(J, 10) = 13 : Crdef(J, 10) = 0.23 : Cndef(J, 10) = 0.14 : Chdef(J, 10) = 0.01 : Omegadef(J, 10) = 1.65 : Phidef(J, 10) = 0.9
        PhiCan(J, 10) = 0.8 : Crmin(J, 10) = 5
        Cw(J, 11) = 13 : Crdef(J, 11) = 0.32 : Cndef(J, 11) = 0.05 : Chdef(J, 11) = 0.04 : Omegadef(J, 11) = 1.65 : Phidef(J, 11) = 0.9
        PhiCan(J, 11) = 0.8 : Crmin(J, 11) = 3
        Cw(J, 12) = 24 : Crdef(J, 12) = 0.52 : Cndef(J, 12) = 0.15 : Chdef(J, 12) = 0.001 : Omegadef(J, 12) = 1.9 : Phidef(J, 12) = 0.8
        PhiCan(J, 12) = 0.65 : Crmin(J, 12) = 3
        Cw(J, 13) = 4 : Crdef(J, 13) = 0.4 : Cndef(J, 13) = 0.6 : Chdef(J, 13) = 0.03 : Omegadef(J, 13) = 1.8 : Phidef(J, 13) = 0.85
        PhiCan(J, 13) = 0.7 : Crmin(J, 13) = 2
        Cw(J, 14) = 13 : Crdef(J, 14) = 0.32 : Cndef(J, 14) = 0.1 : Chdef(J, 14) = 0.01 : Omegadef(J, 14) = 1.8 : Phidef(J, 14) = 0.85
        PhiCan(J, 14) = 0.7 : Crmin(J, 14) = 1
        Cw(J, 15) = 2 : Crdef(J, 15) = 0.11 : Cndef(J, 15) = 0.37 : Chdef(J, 15) = 0.01 : Omegadef(J, 15) = 2 : Phidef(J, 15) = 0.75
        PhiCan(J, 15) = 0.65 : Crmin(J, 15) = 1
        Cw(J, 16) = 13 : Crdef(J, 16) = 0.47 : Cndef(J, 16) = 0.25 : Chdef(J, 16) = 0.04 : Omegadef(J, 16) = 1.9 : Phidef(J, 16) = 0.8
        PhiCan(J, 16) = 0.65 : Crmin(J, 16) = 1

        ' Style 3 fills every case except 7, 8, 15 and 16 in both branches. Those four cases keep
        ' Cw = 0 and are always computed by the older formulas. Notation3 is set only here, yet it
        ' labels the Pn line of the trace for every style. The two branches differ only in case 2,
        ' where the first branch uses Cw 20 and Crdef 0.15 and the else branch uses the case 6
        ' values.
        J = 3
        If IsSpec2001(Param.Spec) = True Or IsSpec2004(Param.Spec) = True Then

            Notation3 = "NAS Eq. C3.4.1-1"
            Cw(J, 1) = 10 : Crdef(J, 1) = 0.14 : Cndef(J, 1) = 0.28 : Chdef(J, 1) = 0.001 : Omegadef(J, 1) = 2 : Phidef(J, 1) = 0.75
            PhiCan(J, 1) = 0.6 : Crmin(J, 1) = 5
            Cw(J, 2) = 20 : Crdef(J, 2) = 0.15 : Cndef(J, 2) = 0.05 : Chdef(J, 2) = 0.003 : Omegadef(J, 2) = 1.65 : Phidef(J, 2) = 0.9
            PhiCan(J, 2) = 0.8 : Crmin(J, 2) = 5
            Cw(J, 3) = 15.5 : Crdef(J, 3) = 0.09 : Cndef(J, 3) = 0.08 : Chdef(J, 3) = 0.04 : Omegadef(J, 3) = 2 : Phidef(J, 3) = 0.75
            PhiCan(J, 3) = 0.65 : Crmin(J, 3) = 3
            Cw(J, 4) = 36 : Crdef(J, 4) = 0.14 : Cndef(J, 4) = 0.08 : Chdef(J, 4) = 0.04 : Omegadef(J, 4) = 2 : Phidef(J, 4) = 0.75
            PhiCan(J, 4) = 0.65 : Crmin(J, 4) = 3
            Cw(J, 5) = 10 : Crdef(J, 5) = 0.14 : Cndef(J, 5) = 0.28 : Chdef(J, 5) = 0.001 : Omegadef(J, 5) = 2 : Phidef(J, 5) = 0.75
            PhiCan(J, 5) = 0.6 : Crmin(J, 5) = 5
            Cw(J, 6) = 20.5 : Crdef(J, 6) = 0.17 : Cndef(J, 6) = 0.11 : Chdef(J, 6) = 0.001 : Omegadef(J, 6) = 1.75
            Phidef(J, 6) = 0.85 : PhiCan(J, 6) = 0.75 : Crmin(J, 6) = 3
            Cw(J, 9) = 10 : Crdef(J, 9) = 0.14 : Cndef(J, 9) = 0.28 : Chdef(J, 9) = 0.001 : Omegadef(J, 9) = 2 : Phidef(J, 9) = 0.75
            PhiCan(J, 9) = 0.6 : Crmin(J, 9) = 5
            Cw(J, 10) = 20.5 : Crdef(J, 10) = 0.17 : Cndef(J, 10) = 0.11 : Chdef(J, 10) = 0.001 : Omegadef(J, 10) = 1.75
            Phidef(J, 10) = 0.85 : PhiCan(J, 10) = 0.75 : Crmin(J, 10) = 3
            Cw(J, 11) = 15.5 : Crdef(J, 11) = 0.09 : Cndef(J, 11) = 0.08 : Chdef(J, 11) = 0.04 : Omegadef(J, 11) = 2 : Phidef(J, 11) = 0.75
            PhiCan(J, 11) = 0.65 : Crmin(J, 11) = 3
            Cw(J, 12) = 36 : Crdef(J, 12) = 0.14 : Cndef(J, 12) = 0.08 : Chdef(J, 12) = 0.04 : Omegadef(J, 12) = 2 : Phidef(J, 12) = 0.75
            PhiCan(J, 12) = 0.65 : Crmin(J, 12) = 3
            Cw(J, 13) = 10 : Crdef(J, 13) = 0.14 : Cndef(J, 13) = 0.28 : Chdef(J, 13) = 0.001 : Omegadef(J, 13) = 2 : Phidef(J, 13) = 0.75
            PhiCan(J, 13) = 0.6 : Crmin(J, 13) = 5
            Cw(J, 14) = 20.5 : Crdef(J, 14) = 0.17 : Cndef(J, 14) = 0.11 : Chdef(J, 14) = 0.001 : Omegadef(J, 14) = 1.75
            Phidef(J, 14) = 0.85 : PhiCan(J, 14) = 0.75 : Crmin(J, 14) = 3
        Else
            Notation3 = "NAS Eq. C3.4.1-1"
            ' Only the equation label in the trace changes at 2016 and later. The coefficients
            ' below are the same for every spec that reaches this branch.
            If SpecYear(Param.Spec) >= 2016 Then Notation3 = "NAS Eq. G5-1"

            Cw(J, 1) = 10 : Crdef(J, 1) = 0.14 : Cndef(J, 1) = 0.28 : Chdef(J, 1) = 0.001 : Omegadef(J, 1) = 2 : Phidef(J, 1) = 0.75
            PhiCan(J, 1) = 0.6 : Crmin(J, 1) = 5

            Cw(J, 2) = 20.5 : Crdef(J, 2) = 0.17 : Cndef(J, 2) = 0.11 : Chdef(J, 2) = 0.001 : Omegadef(J, 2) = 1.75
            Phidef(J, 2) = 0.85 : PhiCan(J, 2) = 0.75 : Crmin(J, 2) = 5

            Cw(J, 3) = 15.5 : Crdef(J, 3) = 0.09 : Cndef(J, 3) = 0.08 : Chdef(J, 3) = 0.04 : Omegadef(J, 3) = 2 : Phidef(J, 3) = 0.75
            PhiCan(J, 3) = 0.65 : Crmin(J, 3) = 3
            Cw(J, 4) = 36 : Crdef(J, 4) = 0.14 : Cndef(J, 4) = 0.08 : Chdef(J, 4) = 0.04 : Omegadef(J, 4) = 2 : Phidef(J, 4) = 0.75
            PhiCan(J, 4) = 0.65 : Crmin(J, 4) = 3
            Cw(J, 5) = 10 : Crdef(J, 5) = 0.14 : Cndef(J, 5) = 0.28 : Chdef(J, 5) = 0.001 : Omegadef(J, 5) = 2 : Phidef(J, 5) = 0.75
            PhiCan(J, 5) = 0.6 : Crmin(J, 5) = 5
            Cw(J, 6) = 20.5 : Crdef(J, 6) = 0.17 : Cndef(J, 6) = 0.11 : Chdef(J, 6) = 0.001 : Omegadef(J, 6) = 1.75
            Phidef(J, 6) = 0.85 : PhiCan(J, 6) = 0.75 : Crmin(J, 6) = 3

            Cw(J, 9) = 10 : Crdef(J, 9) = 0.14 : Cndef(J, 9) = 0.28 : Chdef(J, 9) = 0.001 : Omegadef(J, 9) = 2 : Phidef(J, 9) = 0.75
            PhiCan(J, 9) = 0.6 : Crmin(J, 9) = 5
            Cw(J, 10) = 20.5 : Crdef(J, 10) = 0.17 : Cndef(J, 10) = 0.11 : Chdef(J, 10) = 0.001 : Omegadef(J, 10) = 1.75
            Phidef(J, 10) = 0.85 : PhiCan(J, 10) = 0.75 : Crmin(J, 10) = 3
            Cw(J, 11) = 15.5 : Crdef(J, 11) = 0.09 : Cndef(J, 11) = 0.08 : Chdef(J, 11) = 0.04 : Omegadef(J, 11) = 2 : Phidef(J, 11) = 0.75
            PhiCan(J, 11) = 0.65 : Crmin(J, 11) = 3
            Cw(J, 12) = 36 : Crdef(J, 12) = 0.14 : Cndef(J, 12) = 0.08 : Chdef(J, 12) = 0.04 : Omegadef(J, 12) = 2 : Phidef(J, 12) = 0.75
            PhiCan(J, 12) = 0.65 : Crmin(J, 12) = 3

            Cw(J, 13) = 10 : Crdef(J, 13) = 0.14 : Cndef(J, 13) = 0.28 : Chdef(J, 13) = 0.001 : Omegadef(J, 13) = 2 : Phidef(J, 13) = 0.75
            PhiCan(J, 13) = 0.6 : Crmin(J, 13) = 5
            Cw(J, 14) = 20.5 : Crdef(J, 14) = 0.17 : Cndef(J, 14) = 0.11 : Chdef(J, 14) = 0.001 : Omegadef(J, 14) = 1.75
            Phidef(J, 14) = 0.85 : PhiCan(J, 14) = 0.75 : Crmin(J, 14) = 3

        End If

        ' For style 6 the two branches differ in one cell only: Crmin(6, 2) is 5 in the first
        ' branch and 5.5 in the else branch. That value feeds only the R/t warning flag and never
        ' the computed Pne.
        J = 6
        If IsSpec2001(Param.Spec) = True Or IsSpec2004(Param.Spec) = True Then
            Cw(J, 1) = 4 : Crdef(J, 1) = 0.14 : Cndef(J, 1) = 0.35 : Chdef(J, 1) = 0.02 : Omegadef(J, 1) = 1.75 : Phidef(J, 1) = 0.85
            PhiCan(J, 1) = 0.75 : Crmin(J, 1) = 9
            Cw(J, 2) = 13 : Crdef(J, 2) = 0.23 : Cndef(J, 2) = 0.14 : Chdef(J, 2) = 0.01 : Omegadef(J, 2) = 1.65 : Phidef(J, 2) = 0.9
            PhiCan(J, 2) = 0.8 : Crmin(J, 2) = 5
            Cw(J, 3) = 9 : Crdef(J, 3) = 0.05 : Cndef(J, 3) = 0.16 : Chdef(J, 3) = 0.052 : Omegadef(J, 3) = 1.75 : Phidef(J, 3) = 0.85
            PhiCan(J, 3) = 0.75 : Crmin(J, 3) = 12
            Cw(J, 4) = 24 : Crdef(J, 4) = 0.07 : Cndef(J, 4) = 0.07 : Chdef(J, 4) = 0.04 : Omegadef(J, 4) = 1.85 : Phidef(J, 4) = 0.8
            PhiCan(J, 4) = 0.7 : Crmin(J, 4) = 12
            Cw(J, 5) = 4 : Crdef(J, 5) = 0.4 : Cndef(J, 5) = 0.6 : Chdef(J, 5) = 0.03 : Omegadef(J, 5) = 1.8 : Phidef(J, 5) = 0.85
            PhiCan(J, 5) = 0.7 : Crmin(J, 5) = 2
            Cw(J, 6) = 13 : Crdef(J, 6) = 0.32 : Cndef(J, 6) = 0.1 : Chdef(J, 6) = 0.01 : Omegadef(J, 6) = 1.8 : Phidef(J, 6) = 0.85
            PhiCan(J, 6) = 0.7 : Crmin(J, 6) = 1
            Cw(J, 7) = 2 : Crdef(J, 7) = 0.11 : Cndef(J, 7) = 0.37 : Chdef(J, 7) = 0.01 : Omegadef(J, 7) = 2 : Phidef(J, 7) = 0.75
            PhiCan(J, 7) = 0.65 : Crmin(J, 7) = 1
            Cw(J, 8) = 13 : Crdef(J, 8) = 0.47 : Cndef(J, 8) = 0.25 : Chdef(J, 8) = 0.04 : Omegadef(J, 8) = 1.9 : Phidef(J, 8) = 0.8
            PhiCan(J, 8) = 0.65 : Crmin(J, 8) = 1
            Cw(J, 9) = 5 : Crdef(J, 9) = 0.09 : Cndef(J, 9) = 0.02 : Chdef(J, 9) = 0.001 : Omegadef(J, 9) = 1.8 : Phidef(J, 9) = 0.85
            PhiCan(J, 9) = 0.75 : Crmin(J, 9) = 5
            Cw(J, 10) = 13 : Crdef(J, 10) = 0.23 : Cndef(J, 10) = 0.14 : Chdef(J, 10) = 0.01 : Omegadef(J, 10) = 1.65 : Phidef(J, 10) = 0.9
            PhiCan(J, 10) = 0.8 : Crmin(J, 10) = 5
            Cw(J, 11) = 13 : Crdef(J, 11) = 0.32 : Cndef(J, 11) = 0.05 : Chdef(J, 11) = 0.04 : Omegadef(J, 11) = 1.65 : Phidef(J, 11) = 0.9
            PhiCan(J, 11) = 0.8 : Crmin(J, 11) = 3
            Cw(J, 12) = 24 : Crdef(J, 12) = 0.52 : Cndef(J, 12) = 0.15 : Chdef(J, 12) = 0.001 : Omegadef(J, 12) = 1.9 : Phidef(J, 12) = 0.8
            PhiCan(J, 12) = 0.65 : Crmin(J, 12) = 3
            Cw(J, 13) = 4 : Crdef(J, 13) = 0.4 : Cndef(J, 13) = 0.6 : Chdef(J, 13) = 0.03 : Omegadef(J, 13) = 1.8 : Phidef(J, 13) = 0.85
            PhiCan(J, 13) = 0.7 : Crmin(J, 13) = 2
            Cw(J, 14) = 13 : Crdef(J, 14) = 0.32 : Cndef(J, 14) = 0.1 : Chdef(J, 14) = 0.01 : Omegadef(J, 14) = 1.8 : Phidef(J, 14) = 0.85
            PhiCan(J, 14) = 0.7 : Crmin(J, 14) = 1
            Cw(J, 15) = 2 : Crdef(J, 15) = 0.11 : Cndef(J, 15) = 0.37 : Chdef(J, 15) = 0.01 : Omegadef(J, 15) = 2 : Phidef(J, 15) = 0.75
            PhiCan(J, 15) = 0.65 : Crmin(J, 15) = 1
            Cw(J, 16) = 13 : Crdef(J, 16) = 0.47 : Cndef(J, 16) = 0.25 : Chdef(J, 16) = 0.04 : Omegadef(J, 16) = 1.9 : Phidef(J, 16) = 0.8
            PhiCan(J, 16) = 0.65 : Crmin(J, 16) = 1
        Else
            Cw(J, 1) = 4 : Crdef(J, 1) = 0.14 : Cndef(J, 1) = 0.35 : Chdef(J, 1) = 0.02 : Omegadef(J, 1) = 1.75 : Phidef(J, 1) = 0.85
            PhiCan(J, 1) = 0.75 : Crmin(J, 1) = 9
            Cw(J, 2) = 13 : Crdef(J, 2) = 0.23 : Cndef(J, 2) = 0.14 : Chdef(J, 2) = 0.01 : Omegadef(J, 2) = 1.65 : Phidef(J, 2) = 0.9
            PhiCan(J, 2) = 0.8 : Crmin(J, 2) = 5.5
            Cw(J, 3) = 9 : Crdef(J, 3) = 0.05 : Cndef(J, 3) = 0.16 : Chdef(J, 3) = 0.052 : Omegadef(J, 3) = 1.75 : Phidef(J, 3) = 0.85
            PhiCan(J, 3) = 0.75 : Crmin(J, 3) = 12
            Cw(J, 4) = 24 : Crdef(J, 4) = 0.07 : Cndef(J, 4) = 0.07 : Chdef(J, 4) = 0.04 : Omegadef(J, 4) = 1.85 : Phidef(J, 4) = 0.8
            PhiCan(J, 4) = 0.7 : Crmin(J, 4) = 12
            Cw(J, 5) = 4 : Crdef(J, 5) = 0.4 : Cndef(J, 5) = 0.6 : Chdef(J, 5) = 0.03 : Omegadef(J, 5) = 1.8 : Phidef(J, 5) = 0.85
            PhiCan(J, 5) = 0.7 : Crmin(J, 5) = 2
            Cw(J, 6) = 13 : Crdef(J, 6) = 0.32 : Cndef(J, 6) = 0.1 : Chdef(J, 6) = 0.01 : Omegadef(J, 6) = 1.8 : Phidef(J, 6) = 0.85
            PhiCan(J, 6) = 0.7 : Crmin(J, 6) = 1
            Cw(J, 7) = 2 : Crdef(J, 7) = 0.11 : Cndef(J, 7) = 0.37 : Chdef(J, 7) = 0.01 : Omegadef(J, 7) = 2 : Phidef(J, 7) = 0.75
            PhiCan(J, 7) = 0.65 : Crmin(J, 7) = 1
            Cw(J, 8) = 13 : Crdef(J, 8) = 0.47 : Cndef(J, 8) = 0.25 : Chdef(J, 8) = 0.04 : Omegadef(J, 8) = 1.9 : Phidef(J, 8) = 0.8
            PhiCan(J, 8) = 0.65 : Crmin(J, 8) = 1
            Cw(J, 9) = 5 : Crdef(J, 9) = 0.09 : Cndef(J, 9) = 0.02 : Chdef(J, 9) = 0.001 : Omegadef(J, 9) = 1.8 : Phidef(J, 9) = 0.85
            PhiCan(J, 9) = 0.75 : Crmin(J, 9) = 5
            Cw(J, 10) = 13 : Crdef(J, 10) = 0.23 : Cndef(J, 10) = 0.14 : Chdef(J, 10) = 0.01 : Omegadef(J, 10) = 1.65 : Phidef(J, 10) = 0.9
            PhiCan(J, 10) = 0.8 : Crmin(J, 10) = 5
            Cw(J, 11) = 13 : Crdef(J, 11) = 0.32 : Cndef(J, 11) = 0.05 : Chdef(J, 11) = 0.04 : Omegadef(J, 11) = 1.65 : Phidef(J, 11) = 0.9
            PhiCan(J, 11) = 0.8 : Crmin(J, 11) = 3
            Cw(J, 12) = 24 : Crdef(J, 12) = 0.52 : Cndef(J, 12) = 0.15 : Chdef(J, 12) = 0.001 : Omegadef(J, 12) = 1.9 : Phidef(J, 12) = 0.8
            PhiCan(J, 12) = 0.65 : Crmin(J, 12) = 3
            Cw(J, 13) = 4 : Crdef(J, 13) = 0.4 : Cndef(J, 13) = 0.6 : Chdef(J, 13) = 0.03 : Omegadef(J, 13) = 1.8 : Phidef(J, 13) = 0.85
            PhiCan(J, 13) = 0.7 : Crmin(J, 13) = 2
            Cw(J, 14) = 13 : Crdef(J, 14) = 0.32 : Cndef(J, 14) = 0.1 : Chdef(J, 14) = 0.01 : Omegadef(J, 14) = 1.8 : Phidef(J, 14) = 0.85
            PhiCan(J, 14) = 0.7 : Crmin(J, 14) = 1
            Cw(J, 15) = 2 : Crdef(J, 15) = 0.11 : Cndef(J, 15) = 0.37 : Chdef(J, 15) = 0.01 : Omegadef(J, 15) = 2 : Phidef(J, 15) = 0.75
            PhiCan(J, 15) = 0.65 : Crmin(J, 15) = 1
            Cw(J, 16) = 13 : Crdef(J, 16) = 0.47 : Cndef(J, 16) = 0.25 : Chdef(J, 16) = 0.04 : Omegadef(J, 16) = 1.9 : Phidef(J, 16) = 0.8
            PhiCan(J, 16) = 0.65 : Crmin(J, 16) = 1
        End If

        ' The style 4 coefficients do not depend on the spec. They match the first style 6 branch
        ' entry for entry, so style 4 and style 6 give the same Pne and flags under 2001 and 2004.
        J = 4
        Cw(J, 1) = 4 : Crdef(J, 1) = 0.14 : Cndef(J, 1) = 0.35 : Chdef(J, 1) = 0.02 : Omegadef(J, 1) = 1.75 : Phidef(J, 1) = 0.85
        PhiCan(J, 1) = 0.75 : Crmin(J, 1) = 9
        Cw(J, 2) = 13 : Crdef(J, 2) = 0.23 : Cndef(J, 2) = 0.14 : Chdef(J, 2) = 0.01 : Omegadef(J, 2) = 1.65 : Phidef(J, 2) = 0.9
        PhiCan(J, 2) = 0.8 : Crmin(J, 2) = 5
        Cw(J, 3) = 9 : Crdef(J, 3) = 0.05 : Cndef(J, 3) = 0.16 : Chdef(J, 3) = 0.052 : Omegadef(J, 3) = 1.75 : Phidef(J, 3) = 0.85
        PhiCan(J, 3) = 0.75 : Crmin(J, 3) = 12
        Cw(J, 4) = 24 : Crdef(J, 4) = 0.07 : Cndef(J, 4) = 0.07 : Chdef(J, 4) = 0.04 : Omegadef(J, 4) = 1.85 : Phidef(J, 4) = 0.8
        PhiCan(J, 4) = 0.7 : Crmin(J, 4) = 12
        Cw(J, 5) = 4 : Crdef(J, 5) = 0.4 : Cndef(J, 5) = 0.6 : Chdef(J, 5) = 0.03 : Omegadef(J, 5) = 1.8 : Phidef(J, 5) = 0.85
        PhiCan(J, 5) = 0.7 : Crmin(J, 5) = 2
        Cw(J, 6) = 13 : Crdef(J, 6) = 0.32 : Cndef(J, 6) = 0.1 : Chdef(J, 6) = 0.01 : Omegadef(J, 6) = 1.8 : Phidef(J, 6) = 0.85
        PhiCan(J, 6) = 0.7 : Crmin(J, 6) = 1
        Cw(J, 7) = 2 : Crdef(J, 7) = 0.11 : Cndef(J, 7) = 0.37 : Chdef(J, 7) = 0.01 : Omegadef(J, 7) = 2 : Phidef(J, 7) = 0.75
        PhiCan(J, 7) = 0.65 : Crmin(J, 7) = 1
        Cw(J, 8) = 13 : Crdef(J, 8) = 0.47 : Cndef(J, 8) = 0.25 : Chdef(J, 8) = 0.04 : Omegadef(J, 8) = 1.9 : Phidef(J, 8) = 0.8
        PhiCan(J, 8) = 0.65 : Crmin(J, 8) = 1
        Cw(J, 9) = 5 : Crdef(J, 9) = 0.09 : Cndef(J, 9) = 0.02 : Chdef(J, 9) = 0.001 : Omegadef(J, 9) = 1.8 : Phidef(J, 9) = 0.85
        PhiCan(J, 9) = 0.75 : Crmin(J, 9) = 5
        Cw(J, 10) = 13 : Crdef(J, 10) = 0.23 : Cndef(J, 10) = 0.14 : Chdef(J, 10) = 0.01 : Omegadef(J, 10) = 1.65 : Phidef(J, 10) = 0.9
        PhiCan(J, 10) = 0.8 : Crmin(J, 10) = 5
        Cw(J, 11) = 13 : Crdef(J, 11) = 0.32 : Cndef(J, 11) = 0.05 : Chdef(J, 11) = 0.04 : Omegadef(J, 11) = 1.65 : Phidef(J, 11) = 0.9
        PhiCan(J, 11) = 0.8 : Crmin(J, 11) = 3
        Cw(J, 12) = 24 : Crdef(J, 12) = 0.52 : Cndef(J, 12) = 0.15 : Chdef(J, 12) = 0.001 : Omegadef(J, 12) = 1.9 : Phidef(J, 12) = 0.8
        PhiCan(J, 12) = 0.65 : Crmin(J, 12) = 3
        Cw(J, 13) = 4 : Crdef(J, 13) = 0.4 : Cndef(J, 13) = 0.6 : Chdef(J, 13) = 0.03 : Omegadef(J, 13) = 1.8 : Phidef(J, 13) = 0.85
        PhiCan(J, 13) = 0.7 : Crmin(J, 13) = 2
        Cw(J, 14) = 13 : Crdef(J, 14) = 0.32 : Cndef(J, 14) = 0.1 : Chdef(J, 14) = 0.01 : Omegadef(J, 14) = 1.8 : Phidef(J, 14) = 0.85
        PhiCan(J, 14) = 0.7 : Crmin(J, 14) = 1
        Cw(J, 15) = 2 : Crdef(J, 15) = 0.11 : Cndef(J, 15) = 0.37 : Chdef(J, 15) = 0.01 : Omegadef(J, 15) = 2 : Phidef(J, 15) = 0.75
        PhiCan(J, 15) = 0.65 : Crmin(J, 15) = 1
        Cw(J, 16) = 13 : Crdef(J, 16) = 0.47 : Cndef(J, 16) = 0.25 : Chdef(J, 16) = 0.04 : Omegadef(J, 16) = 1.9 : Phidef(J, 16) = 0.8
        PhiCan(J, 16) = 0.65 : Crmin(J, 16) = 1

        ' Style 7: cases 11, 12, 15 and 16 are never filled. The branches differ only in Omegadef,
        ' Phidef and PhiCan of cases 2, 6, 10 and 14.
        J = 7
        If IsSpec2001(Param.Spec) = True Or IsSpec2004(Param.Spec) = True Then
            Cw(J, 1) = 4 : Crdef(J, 1) = 0.25 : Cndef(J, 1) = 0.68 : Chdef(J, 1) = 0.04 : Omegadef(J, 1) = 2 : Phidef(J, 1) = 0.75
            PhiCan(J, 1) = 0.65 : Crmin(J, 1) = 5
            Cw(J, 2) = 17 : Crdef(J, 2) = 0.13 : Cndef(J, 2) = 0.13 : Chdef(J, 2) = 0.04 : Omegadef(J, 2) = 1.9 : Phidef(J, 2) = 0.8
            PhiCan(J, 2) = 0.7 : Crmin(J, 2) = 10
            Cw(J, 3) = 9 : Crdef(J, 3) = 0.1 : Cndef(J, 3) = 0.07 : Chdef(J, 3) = 0.03 : Omegadef(J, 3) = 1.75 : Phidef(J, 3) = 0.85
            PhiCan(J, 3) = 0.75 : Crmin(J, 3) = 10
            Cw(J, 4) = 10 : Crdef(J, 4) = 0.14 : Cndef(J, 4) = 0.22 : Chdef(J, 4) = 0.02 : Omegadef(J, 4) = 1.8 : Phidef(J, 4) = 0.85
            PhiCan(J, 4) = 0.75 : Crmin(J, 4) = 10
            Cw(J, 5) = 4 : Crdef(J, 5) = 0.25 : Cndef(J, 5) = 0.68 : Chdef(J, 5) = 0.04 : Omegadef(J, 5) = 2 : Phidef(J, 5) = 0.75
            PhiCan(J, 5) = 0.65 : Crmin(J, 5) = 5
            Cw(J, 6) = 17 : Crdef(J, 6) = 0.13 : Cndef(J, 6) = 0.13 : Chdef(J, 6) = 0.04 : Omegadef(J, 6) = 1.9 : Phidef(J, 6) = 0.8
            PhiCan(J, 6) = 0.7 : Crmin(J, 6) = 10
            Cw(J, 7) = 9 : Crdef(J, 7) = 0.1 : Cndef(J, 7) = 0.07 : Chdef(J, 7) = 0.03 : Omegadef(J, 7) = 1.75 : Phidef(J, 7) = 0.85
            PhiCan(J, 7) = 0.75 : Crmin(J, 7) = 10
            Cw(J, 8) = 10 : Crdef(J, 8) = 0.14 : Cndef(J, 8) = 0.22 : Chdef(J, 8) = 0.02 : Omegadef(J, 8) = 1.8 : Phidef(J, 8) = 0.85
            PhiCan(J, 8) = 0.75 : Crmin(J, 8) = 10
            Cw(J, 9) = 4 : Crdef(J, 9) = 0.25 : Cndef(J, 9) = 0.68 : Chdef(J, 9) = 0.04 : Omegadef(J, 9) = 2 : Phidef(J, 9) = 0.75
            PhiCan(J, 9) = 0.65 : Crmin(J, 9) = 4
            Cw(J, 10) = 17 : Crdef(J, 10) = 0.13 : Cndef(J, 10) = 0.13 : Chdef(J, 10) = 0.04 : Omegadef(J, 10) = 1.7 : Phidef(J, 10) = 0.9
            PhiCan(J, 10) = 0.75 : Crmin(J, 10) = 4
            Cw(J, 13) = 4 : Crdef(J, 13) = 0.25 : Cndef(J, 13) = 0.68 : Chdef(J, 13) = 0.04 : Omegadef(J, 13) = 2 : Phidef(J, 13) = 0.75
            PhiCan(J, 13) = 0.65 : Crmin(J, 13) = 4
            Cw(J, 14) = 17 : Crdef(J, 14) = 0.13 : Cndef(J, 14) = 0.13 : Chdef(J, 14) = 0.04 : Omegadef(J, 14) = 1.7 : Phidef(J, 14) = 0.9
            PhiCan(J, 14) = 0.75 : Crmin(J, 14) = 4
        Else
            Cw(J, 1) = 4 : Crdef(J, 1) = 0.25 : Cndef(J, 1) = 0.68 : Chdef(J, 1) = 0.04 : Omegadef(J, 1) = 2 : Phidef(J, 1) = 0.75
            PhiCan(J, 1) = 0.65 : Crmin(J, 1) = 5
            Cw(J, 2) = 17 : Crdef(J, 2) = 0.13 : Cndef(J, 2) = 0.13 : Chdef(J, 2) = 0.04 : Omegadef(J, 2) = 1.8 : Phidef(J, 2) = 0.85
            PhiCan(J, 2) = 0.7 : Crmin(J, 2) = 10
            Cw(J, 3) = 9 : Crdef(J, 3) = 0.1 : Cndef(J, 3) = 0.07 : Chdef(J, 3) = 0.03 : Omegadef(J, 3) = 1.75 : Phidef(J, 3) = 0.85
            PhiCan(J, 3) = 0.75 : Crmin(J, 3) = 10
            Cw(J, 4) = 10 : Crdef(J, 4) = 0.14 : Cndef(J, 4) = 0.22 : Chdef(J, 4) = 0.02 : Omegadef(J, 4) = 1.8 : Phidef(J, 4) = 0.85
            PhiCan(J, 4) = 0.75 : Crmin(J, 4) = 10
            Cw(J, 5) = 4 : Crdef(J, 5) = 0.25 : Cndef(J, 5) = 0.68 : Chdef(J, 5) = 0.04 : Omegadef(J, 5) = 2 : Phidef(J, 5) = 0.75
            PhiCan(J, 5) = 0.65 : Crmin(J, 5) = 5
            Cw(J, 6) = 17 : Crdef(J, 6) = 0.13 : Cndef(J, 6) = 0.13 : Chdef(J, 6) = 0.04 : Omegadef(J, 6) = 1.8 : Phidef(J, 6) = 0.85
            PhiCan(J, 6) = 0.7 : Crmin(J, 6) = 10
            Cw(J, 7) = 9 : Crdef(J, 7) = 0.1 : Cndef(J, 7) = 0.07 : Chdef(J, 7) = 0.03 : Omegadef(J, 7) = 1.75 : Phidef(J, 7) = 0.85
            PhiCan(J, 7) = 0.75 : Crmin(J, 7) = 10
            Cw(J, 8) = 10 : Crdef(J, 8) = 0.14 : Cndef(J, 8) = 0.22 : Chdef(J, 8) = 0.02 : Omegadef(J, 8) = 1.8 : Phidef(J, 8) = 0.85
            PhiCan(J, 8) = 0.75 : Crmin(J, 8) = 10
            Cw(J, 9) = 4 : Crdef(J, 9) = 0.25 : Cndef(J, 9) = 0.68 : Chdef(J, 9) = 0.04 : Omegadef(J, 9) = 2 : Phidef(J, 9) = 0.75
            PhiCan(J, 9) = 0.65 : Crmin(J, 9) = 4
            Cw(J, 10) = 17 : Crdef(J, 10) = 0.13 : Cndef(J, 10) = 0.13 : Chdef(J, 10) = 0.04 : Omegadef(J, 10) = 1.8 : Phidef(J, 10) = 0.85
            PhiCan(J, 10) = 0.7 : Crmin(J, 10) = 4
            Cw(J, 13) = 4 : Crdef(J, 13) = 0.25 : Cndef(J, 13) = 0.68 : Chdef(J, 13) = 0.04 : Omegadef(J, 13) = 2 : Phidef(J, 13) = 0.75
            PhiCan(J, 13) = 0.65 : Crmin(J, 13) = 4
            Cw(J, 14) = 17 : Crdef(J, 14) = 0.13 : Cndef(J, 14) = 0.13 : Chdef(J, 14) = 0.04 : Omegadef(J, 14) = 1.8 : Phidef(J, 14) = 0.85
            PhiCan(J, 14) = 0.7 : Crmin(J, 14) = 4
        End If

        ' Unlike the other spec-dependent styles, style 8 takes its first branch only for
        ' IsSpec2001, so 2004 uses the else values. The branches differ in cases 1, 5, 9 and 13,
        ' and in Crmin for cases 10 and 14.
        J = 8
        If IsSpec2001(Param.Spec) Then
            Cw(J, 1) = 3 : Crdef(J, 1) = 0.08 : Cndef(J, 1) = 0.7 : Chdef(J, 1) = 0.055 : Omegadef(J, 1) = 2.25 : Phidef(J, 1) = 0.65
            PhiCan(J, 1) = 0.55 : Crmin(J, 1) = 7
            Cw(J, 2) = 8 : Crdef(J, 2) = 0.1 : Cndef(J, 2) = 0.17 : Chdef(J, 2) = 0.004 : Omegadef(J, 2) = 1.75 : Phidef(J, 2) = 0.85
            PhiCan(J, 2) = 0.75 : Crmin(J, 2) = 10
            Cw(J, 3) = 9 : Crdef(J, 3) = 0.12 : Cndef(J, 3) = 0.14 : Chdef(J, 3) = 0.04 : Omegadef(J, 3) = 1.8 : Phidef(J, 3) = 0.85
            PhiCan(J, 3) = 0.7 : Crmin(J, 3) = 10
            Cw(J, 4) = 10 : Crdef(J, 4) = 0.11 : Cndef(J, 4) = 0.21 : Chdef(J, 4) = 0.02 : Omegadef(J, 4) = 1.75 : Phidef(J, 4) = 0.85
            PhiCan(J, 4) = 0.75 : Crmin(J, 4) = 10
            Cw(J, 5) = 3 : Crdef(J, 5) = 0.08 : Cndef(J, 5) = 0.7 : Chdef(J, 5) = 0.055 : Omegadef(J, 5) = 2.25 : Phidef(J, 5) = 0.65
            PhiCan(J, 5) = 0.55 : Crmin(J, 5) = 7
            Cw(J, 6) = 8 : Crdef(J, 6) = 0.1 : Cndef(J, 6) = 0.17 : Chdef(J, 6) = 0.004 : Omegadef(J, 6) = 1.75 : Phidef(J, 6) = 0.85
            PhiCan(J, 6) = 0.75 : Crmin(J, 6) = 10
            Cw(J, 7) = 9 : Crdef(J, 7) = 0.12 : Cndef(J, 7) = 0.14 : Chdef(J, 7) = 0.04 : Omegadef(J, 7) = 1.8 : Phidef(J, 7) = 0.85
            PhiCan(J, 7) = 0.7 : Crmin(J, 7) = 10
            Cw(J, 8) = 10 : Crdef(J, 8) = 0.11 : Cndef(J, 8) = 0.21 : Chdef(J, 8) = 0.02 : Omegadef(J, 8) = 1.75 : Phidef(J, 8) = 0.85
            PhiCan(J, 8) = 0.75 : Crmin(J, 8) = 10
            Cw(J, 9) = 3 : Crdef(J, 9) = 0.08 : Cndef(J, 9) = 0.7 : Chdef(J, 9) = 0.055 : Omegadef(J, 9) = 2.25 : Phidef(J, 9) = 0.65
            PhiCan(J, 9) = 0.55 : Crmin(J, 9) = 7
            Cw(J, 10) = 8 : Crdef(J, 10) = 0.1 : Cndef(J, 10) = 0.17 : Chdef(J, 10) = 0.004 : Omegadef(J, 10) = 1.75 : Phidef(J, 10) = 0.85
            PhiCan(J, 10) = 0.75 : Crmin(J, 10) = 7
            Cw(J, 11) = 6 : Crdef(J, 11) = 0.16 : Cndef(J, 11) = 0.15 : Chdef(J, 11) = 0.05 : Omegadef(J, 11) = 1.65 : Phidef(J, 11) = 0.9
            PhiCan(J, 11) = 0.8 : Crmin(J, 11) = 5
            Cw(J, 12) = 17 : Crdef(J, 12) = 0.1 : Cndef(J, 12) = 0.1 : Chdef(J, 12) = 0.046 : Omegadef(J, 12) = 1.65 : Phidef(J, 12) = 0.9
            PhiCan(J, 12) = 0.8 : Crmin(J, 12) = 5
            Cw(J, 13) = 3 : Crdef(J, 13) = 0.08 : Cndef(J, 13) = 0.7 : Chdef(J, 13) = 0.055 : Omegadef(J, 13) = 2.25 : Phidef(J, 13) = 0.65
            PhiCan(J, 13) = 0.55 : Crmin(J, 13) = 7
            Cw(J, 14) = 8 : Crdef(J, 14) = 0.1 : Cndef(J, 14) = 0.17 : Chdef(J, 14) = 0.004 : Omegadef(J, 14) = 1.75 : Phidef(J, 14) = 0.85
            PhiCan(J, 14) = 0.75 : Crmin(J, 14) = 7
            Cw(J, 15) = 6 : Crdef(J, 15) = 0.16 : Cndef(J, 15) = 0.15 : Chdef(J, 15) = 0.05 : Omegadef(J, 15) = 1.65 : Phidef(J, 15) = 0.9
            PhiCan(J, 15) = 0.8 : Crmin(J, 15) = 5
            Cw(J, 16) = 17 : Crdef(J, 16) = 0.1 : Cndef(J, 16) = 0.1 : Chdef(J, 16) = 0.046 : Omegadef(J, 16) = 1.65 : Phidef(J, 16) = 0.9
            PhiCan(J, 16) = 0.8 : Crmin(J, 16) = 5
        Else
            Cw(J, 1) = 4 : Crdef(J, 1) = 0.04 : Cndef(J, 1) = 0.25 : Chdef(J, 1) = 0.025 : Omegadef(J, 1) = 1.7 : Phidef(J, 1) = 0.9
            PhiCan(J, 1) = 0.8 : Crmin(J, 1) = 20
            Cw(J, 2) = 8 : Crdef(J, 2) = 0.1 : Cndef(J, 2) = 0.17 : Chdef(J, 2) = 0.004 : Omegadef(J, 2) = 1.75 : Phidef(J, 2) = 0.85
            PhiCan(J, 2) = 0.75 : Crmin(J, 2) = 10
            Cw(J, 3) = 9 : Crdef(J, 3) = 0.12 : Cndef(J, 3) = 0.14 : Chdef(J, 3) = 0.04 : Omegadef(J, 3) = 1.8 : Phidef(J, 3) = 0.85
            PhiCan(J, 3) = 0.7 : Crmin(J, 3) = 10
            Cw(J, 4) = 10 : Crdef(J, 4) = 0.11 : Cndef(J, 4) = 0.21 : Chdef(J, 4) = 0.02 : Omegadef(J, 4) = 1.75 : Phidef(J, 4) = 0.85
            PhiCan(J, 4) = 0.75 : Crmin(J, 4) = 10
            Cw(J, 5) = 4 : Crdef(J, 5) = 0.04 : Cndef(J, 5) = 0.25 : Chdef(J, 5) = 0.025 : Omegadef(J, 5) = 1.7 : Phidef(J, 5) = 0.9
            PhiCan(J, 5) = 0.8 : Crmin(J, 5) = 20
            Cw(J, 6) = 8 : Crdef(J, 6) = 0.1 : Cndef(J, 6) = 0.17 : Chdef(J, 6) = 0.004 : Omegadef(J, 6) = 1.75 : Phidef(J, 6) = 0.85
            PhiCan(J, 6) = 0.75 : Crmin(J, 6) = 10
            Cw(J, 7) = 9 : Crdef(J, 7) = 0.12 : Cndef(J, 7) = 0.14 : Chdef(J, 7) = 0.04 : Omegadef(J, 7) = 1.8 : Phidef(J, 7) = 0.85
            PhiCan(J, 7) = 0.7 : Crmin(J, 7) = 10
            Cw(J, 8) = 10 : Crdef(J, 8) = 0.11 : Cndef(J, 8) = 0.21 : Chdef(J, 8) = 0.02 : Omegadef(J, 8) = 1.75 : Phidef(J, 8) = 0.85
            PhiCan(J, 8) = 0.75 : Crmin(J, 8) = 10
            Cw(J, 9) = 3 : Crdef(J, 9) = 0.04 : Cndef(J, 9) = 0.29 : Chdef(J, 9) = 0.028 : Omegadef(J, 9) = 2.45 : Phidef(J, 9) = 0.6
            PhiCan(J, 9) = 0.5 : Crmin(J, 9) = 20
            Cw(J, 10) = 8 : Crdef(J, 10) = 0.1 : Cndef(J, 10) = 0.17 : Chdef(J, 10) = 0.004 : Omegadef(J, 10) = 1.75 : Phidef(J, 10) = 0.85
            PhiCan(J, 10) = 0.75 : Crmin(J, 10) = 20
            Cw(J, 11) = 6 : Crdef(J, 11) = 0.16 : Cndef(J, 11) = 0.15 : Chdef(J, 11) = 0.05 : Omegadef(J, 11) = 1.65 : Phidef(J, 11) = 0.9
            PhiCan(J, 11) = 0.8 : Crmin(J, 11) = 5
            Cw(J, 12) = 17 : Crdef(J, 12) = 0.1 : Cndef(J, 12) = 0.1 : Chdef(J, 12) = 0.046 : Omegadef(J, 12) = 1.65 : Phidef(J, 12) = 0.9
            PhiCan(J, 12) = 0.8 : Crmin(J, 12) = 5
            Cw(J, 13) = 3 : Crdef(J, 13) = 0.04 : Cndef(J, 13) = 0.29 : Chdef(J, 13) = 0.028 : Omegadef(J, 13) = 2.45 : Phidef(J, 13) = 0.6
            PhiCan(J, 13) = 0.5 : Crmin(J, 13) = 20
            Cw(J, 14) = 8 : Crdef(J, 14) = 0.1 : Cndef(J, 14) = 0.17 : Chdef(J, 14) = 0.004 : Omegadef(J, 14) = 1.75 : Phidef(J, 14) = 0.85
            PhiCan(J, 14) = 0.75 : Crmin(J, 14) = 20
            Cw(J, 15) = 6 : Crdef(J, 15) = 0.16 : Cndef(J, 15) = 0.15 : Chdef(J, 15) = 0.05 : Omegadef(J, 15) = 1.65 : Phidef(J, 15) = 0.9
            PhiCan(J, 15) = 0.8 : Crmin(J, 15) = 5
            Cw(J, 16) = 17 : Crdef(J, 16) = 0.1 : Cndef(J, 16) = 0.1 : Chdef(J, 16) = 0.046 : Omegadef(J, 16) = 1.65 : Phidef(J, 16) = 0.9
            PhiCan(J, 16) = 0.8 : Crmin(J, 16) = 5
        End If

        ' The trace is rebuilt from scratch on each call, and the message text is copied from the
        ' previously computed Strength.
        strTrace = String.Empty
        Check.Msg = Strength.Msg

        ' The same yield stress and bearing length apply to every element checked. Thickness, by
        ' contrast, is taken per part inside the loop.
        Fy = Material.Fy(4)
        N = Param.N

        CF = 1 : CG = 1

        ' The sums and nEq start at zero, so if no element qualifies, SPn, SPa and SQPn stay 0.
        ' The final step checks for exactly this case.
        Check.SPn = 0 : Check.SPa = 0 : Check.SQPn = 0

        Check.nEq = 0
        For I = 1 To nPart
            ' The whole part shares one thickness, so every ratio R/t, N/t and h/t for its
            ' elements uses this value.
            Thk = Part(I).Thickness

            For B = 1 To Part(I).nElem
                ' Style selects the row of the coefficient tables, so it must lie between 1 and 8.
                ' A larger value would overrun the arrays dimensioned to 8. Style 1 marks an
                ' element that is not checked.
                Style = Part(I).Element(B).Web
                If Style = 1 Then GoTo Nxt_B
                ' Sinphi measures how closely the element lines up with the load. Cutoff 0.7071 is
                ' about sin 45°. For example, an element at 60° under a dirY load gives |sin 60°|
                ' = 0.866 and is kept, while one at 30° gives 0.5 and is skipped.
                If Param.Dir = LoadDirections.dirY Then Sinphi = Abs(Sin(Part(I).Element(B).Ang))
                If Param.Dir = LoadDirections.dirX Then Sinphi = Abs(Cos(Part(I).Element(B).Ang))
                If Sinphi < 0.7071 Then GoTo Nxt_B

                With Part(I)
                    ' E is the neighbouring element at the bearing end of web B. It starts as the
                    ' previous element and becomes the next one when (start minus end) along the
                    ' load axis has the same sign as P. Example: with dirY and P > 0, a web
                    ' running from Y0 = 5 down to Y1 = 0 gives Sign(5) = Sign(P), so E = B + 1,
                    ' the element after the lower end. For P > 0 the end with the smaller
                    ' coordinate is the one used.
                    E = B - 1
                    If Param.Dir = LoadDirections.dirY And Sign(.Element(B).Y0 - .Element(B).Y1) = Sign(Param.P) Then E = B + 1
                    If Param.Dir = LoadDirections.dirX And Sign(.Element(B).X0 - .Element(B).X1) = Sign(Param.P) Then E = B + 1
                    ' Closed parts wrap around, and a wrapped E stays the previous or next element. On
                    ' an open part E becomes 0 or nElem+1, which is the free edge handled below.
                    If E = 0 And .Closed Then E = .nElem
                    If E > .nElem And .Closed Then E = 1
                    W = .Element(B).Wid

                    ' At a free edge there is no corner, so the radius is 0, the angle is a right
                    ' angle, and the bearing point is B's own start or end. With a right angle,
                    ' Sin(Ang) in Pne equals 1.
                    If E < 1 Then
                        R = 0 : Ang = PI / 2
                        X0 = .Element(B).X0 : Y0 = .Element(B).Y0
                    ElseIf E > .nElem Then
                        R = 0 : Ang = PI / 2
                        X0 = .Element(B).X1 : Y0 = .Element(B).Y1
                    ElseIf E = B - 1 Or E = B - 1 + .nElem Then
                        R = .Element(B).Rad : Ang = Abs(.Element(B).Arc)
                        X0 = .Element(E).X1 : Y0 = .Element(E).Y1
                    Else
                        R = .Element(E).Rad : Ang = Abs(.Element(E).Arc)
                        X0 = .Element(E).X0 : Y0 = .Element(E).Y0
                    End If

                    ' Once a real neighbour exists, Sinphi is recomputed from that neighbouring
                    ' element instead of the web, using cos for dirY and sin for dirX. It is 1
                    ' when the neighbour runs square to the load. At a free edge the web's own
                    ' value is kept. This value is retested against 45° later and divides every
                    ' strength stored for the element.
                    If E >= 1 And E <= .nElem Then
                        If Param.Dir = LoadDirections.dirY Then Sinphi = Abs(Cos(.Element(E).Ang))
                        If Param.Dir = LoadDirections.dirX Then Sinphi = Abs(Sin(.Element(E).Ang))
                    End If

                    ' This shifts the bearing point from part-local to section coordinates, which
                    ' is the same frame the notch scan uses for every part.
                    X0 = .XPosition - .Xcg + X0
                    Y0 = .YPosition - .Ycg + Y0
                End With

                For J = 1 To nPart 'Check for Notch
                    With Part(J)
                        ' The walk starts at the last element's end point, so the first segment
                        ' tested runs from there to element 1's start. On a closed part this
                        ' closes the outline.
                        X2 = .XPosition - .Xcg + .Element(.nElem).X1
                        Y2 = .YPosition - .Ycg + .Element(.nElem).Y1
                        For K = 1 To .nElem
                            X1 = X2
                            Y1 = Y2
                            X2 = .XPosition - .Xcg + .Element(K).X0
                            Y2 = .YPosition - .Ycg + .Element(K).Y0

                            ' This segment joins the previous element's end to element K's start.
                            ' On an open part the gap between the last and first elements is not
                            ' material, so it is tested only when K > 1 or the part is closed.
                            If K > 1 Or .Closed Then
                                If Param.Dir = LoadDirections.dirY Then
                                    ' A crossing is detected when the bearing point's coordinate
                                    ' falls between the segment's endpoints, shown by a change of
                                    ' Sign. Because the two signs differ, X1 and X2 cannot be
                                    ' equal, so the interpolation never divides by zero. Segments
                                    ' that pass through the bearing point itself give Y3 = Y0 and
                                    ' do not count.
                                    If Sign(X0 - X1) <> Sign(X0 - X2) Then
                                        Y3 = Y1 + (Y2 - Y1) * (X0 - X1) / (X2 - X1)
                                        ' A crossing counts only if it lies more than two
                                        ' thicknesses from the bearing point, on the side opposite
                                        ' the sign of P. Exit For leaves only the K loop.
                                        If Sign(Param.P) * (Y0 - Y3) > 2 * Thk Then Exit For
                                    End If
                                ElseIf Param.Dir = LoadDirections.dirX Then
                                    If Sign(Y0 - Y1) <> Sign(Y0 - Y2) Then
                                        X3 = X1 + (X2 - X1) * (Y0 - Y1) / (Y2 - Y1)
                                        If Sign(Param.P) * (X0 - X3) > 2 * Thk Then Exit For
                                    End If
                                End If
                            End If

                            ' This is the segment along element K itself, from its start to its
                            ' end, tested with the same rule as the gap segment above.
                            X1 = X2
                            Y1 = Y2
                            X2 = .XPosition - .Xcg + .Element(K).X1
                            Y2 = .YPosition - .Ycg + .Element(K).Y1

                            If Param.Dir = LoadDirections.dirY Then
                                If Sign(X0 - X1) <> Sign(X0 - X2) Then
                                    Y3 = Y1 + (Y2 - Y1) * (X0 - X1) / (X2 - X1)
                                    If Sign(Param.P) * (Y0 - Y3) > 2 * Thk Then Exit For
                                End If
                            ElseIf Param.Dir = LoadDirections.dirX Then
                                If Sign(Y0 - Y1) <> Sign(Y0 - Y2) Then
                                    X3 = X1 + (X2 - X1) * (Y0 - Y1) / (Y2 - Y1)
                                    If Sign(Param.P) * (X0 - X3) > 2 * Thk Then Exit For
                                End If
                            End If
                        Next K
                    End With
                    ' K ends up at nElem or below only when the K loop was left through Exit For.
                    ' That means a crossing was found in part J, so the J loop stops early and J
                    ' stays at or below nPart.
                    If K <= Part(J).nElem Then Exit For
                Next J

                ' J > nPart means no part had material beyond the bearing point, so the element is
                ' checked. The Sinphi test here now applies to the neighbour value set above
                ' rather than to the web angle tested earlier.
                If J > nPart And Sinphi >= Sin(PI / 4) Then
                    Check.nEq = Check.nEq + 1
                    ' The arrays grow by one slot per checked element, and Preserve keeps the
                    ' entries already written. Because nEq rises one at a time, a single ReDim per
                    ' new entry is enough.
                    If Check.nEq > UBound(Check.PeText) Then
                        ReDim Preserve Check.PeText(Check.nEq), Check.Pne(Check.nEq), Check.Pn(Check.nEq), Check.Pae(Check.nEq), Check.Pa(Check.nEq), Check.QPne(Check.nEq), Check.QPn(Check.nEq)
                    End If
                    ' J is now the case index, from 1 to 16, into the tables and the label array.
                    ' The notch scan's final value of J is discarded here.
                    J = 1

                    If Not Param.Fastened Then J = J + 8
                    ' The end term is added when the neighbour E is the first or last element of
                    ' an open part. A free edge leaves E at 0 or nElem + 1, so it does not match
                    ' this test.
                    If (E = 1 Or E = Part(I).nElem) And Not Part(I).Closed Then J = J + 4

                    ' The two spec groups treat the boundary differently. Example with W = 4 and
                    ' Zload = 6: 6 <= 6 adds 2 under 2001, but 6 < 6 fails for the other specs.
                    If IsSpec2001(Param.Spec) Then
                        If Param.Zload <= 1.5 * W Then J = J + 2
                    Else
                        If Param.Zload < 1.5 * W Then J = J + 2
                    End If

                    ' Cases 3 and 7 of styles 2, 4, 5 and 6 need Zend of at least 2.5W to move to
                    ' the even case. Every other combination uses 1.5W. Example with W = 4 and
                    ' Zend = 8: case 3 stays 3 because 8 < 10, while case 11 becomes 12 because 8
                    ' >= 6.
                    If Style = 2 Or Style = 5 Or Style = 6 Or Style = 4 Then
                        If J = 3 Or J = 7 Then
                            If Param.Zend >= 2.5 * W Then J = J + 1
                        ElseIf J = 11 Or J = 15 Then
                            If Param.Zend >= 1.5 * W Then J = J + 1
                        Else
                            If Param.Zend >= 1.5 * W Then J = J + 1
                        End If
                    Else
                        If Param.Zend >= 1.5 * W Then J = J + 1
                    End If

                    ' Each factor is floored at zero so Pne cannot turn negative for large ratios.
                    C1 = 1 - Crdef(Style, J) * Sqrt(R / Thk)
                    If C1 < 0 Then C1 = 0
                    C2 = 1 + Cndef(Style, J) * Sqrt(N / Thk)
                    If C2 < 0 Then C2 = 0
                    C3 = 1 - Chdef(Style, J) * Sqrt(W / Thk)
                    If C3 < 0 Then C3 = 0
                    ' W, the element width, serves as the web height h in this formula and in all
                    ' the limits that follow. Ang is the corner angle found above, so Sin(Ang)
                    ' scales Pne for a bent corner.
                    Pne = Cw(Style, J) * Thk * Thk * Fy * Sin(Ang) * C1 * C2 * C3

                    Omega = Omegadef(Style, J)
                    Phi = Phidef(Style, J)

                    ' Under IsSpecCan the resistance factor comes from PhiCan. Omega always comes
                    ' from Omegadef.
                    If IsSpecCan(Param.Spec) Then Phi = PhiCan(Style, J)

                    ' Total labels the row in PeText. The older formula branch overwrites it with
                    ' its own equation reference.
                    Total = CFSBase.DisplayWeb(Style) & ", " & Notation1(J)

                    ' This trace shows the coefficients taken from the tables. The older formula
                    ' branch replaces the whole block, so only one version is ever appended per
                    ' element.
                    Notation = "  " & Part(I).Name & " element " & CStr(B) & vbNewLine
                    Notation = Notation & "    t=" & Units.DisplayLen1(Thk, 0, True, "", 0, 0) & ", C=" & Units.DisplayNone(Cw(Style, J), "", 0, 0) & ", " & CFSBase.Symbol("q") & "=" & Units.DisplayAngle(Ang, 0, True, "", 0, 0) & vbNewLine
                    Notation = Notation & "    R=" & Units.DisplayLen1(R, 0, True, "", 0, 0) & ", Cr=" & Units.DisplayNone(Crdef(Style, J), "", 0, 0) & vbNewLine
                    Notation = Notation & "    N=" & Units.DisplayLen1(N, 0, True, "", 0, 0) & ", Cn=" & Units.DisplayNone(Cndef(Style, J), "", 0, 0) & vbNewLine
                    Notation = Notation & "    h=" & Units.DisplayLen1(W, 0, True, "", 0, 0) & ", Ch=" & Units.DisplayNone(Chdef(Style, J), "", 0, 0) & vbNewLine
                    Notation = Notation & "    Pn=" & Units.DisplayForce(Pne, 0, True, "", 0, 0) & vbTab & Notation3 & vbNewLine
                    Notation = Notation & "    " & CFSBase.Symbol("W") & "w=" & CStr(Omega) & ", " & CFSBase.Symbol("f") & "w=" & CStr(Phi) & vbNewLine & vbNewLine

                    ' Each limit that is exceeded adds a comma-prefixed flag. The leading comma is
                    ' turned into a semicolon before the text is stored. The flags only annotate
                    ' the result and never change Pne.
                    Notation2 = String.Empty

                    If W / Thk > 200 Then Notation2 = Notation2 & ",h/t>200"

                    If Style = 7 Then
                        If N / Thk > 200 Then Notation2 = Notation2 & ",N/t>200"
                    Else
                        If N / Thk > 210 Then Notation2 = Notation2 & ",N/t>210"
                    End If
                    Select Case Style
                        Case 3 : If N / W > 1 Then Notation2 = Notation2 & ",N/h>1"
                        Case 8 : If N / W > 3 Then Notation2 = Notation2 & ",N/h>3"
                        Case Else : If N / W > 2 Then Notation2 = Notation2 & ",N/h>2"
                    End Select

                    ' The 0.001 radian tolerance keeps a corner of exactly 45° or 90° from raising
                    ' a flag through rounding. Style 8 accepts corners down to 45°, while every
                    ' other style flags anything under 90°.
                    If Style = 8 Then
                        If Ang < PI / 4 - 0.001 Then Notation2 = Notation2 & ",A<45"
                    Else
                        If Ang < PI / 2 - 0.001 Then Notation2 = Notation2 & ",A<90"
                    End If
                    If Ang > PI / 2 + 0.001 Then Notation2 = Notation2 & ",A>90"
                    ' Crmin is the R/t limit for the selected style and case. Example: style 2,
                    ' case 1 has Crmin 9, so R/t = 10 adds ",R/t>9".
                    If R / Thk > Crmin(Style, J) Then Notation2 = Notation2 & ",R/t>" & CStr(Crmin(Style, J))

                    ' The older formulas are used for the 1999 spec, for a case whose table entry
                    ' is blank (Cw = 0), and whenever Material.N(4) > 0. In that branch Pne,
                    ' Total, Omega, Phi, the trace and the flags are all recomputed, and nothing
                    ' from the table formula above survives.
                    If IsSpec1999(Param.Spec) Or Cw(Style, J) = 0 Or Material.N(4) > 0 Then
                        ' The lowest bit of J is rebuilt using a single 1.5W Zend threshold, which
                        ' undoes the 2.5W rule above. The rest of J is kept. The hole factor below
                        ' reads this adjusted J.
                        If J Mod 2 = 0 Then J = J - 1
                        If Param.Zend >= 1.5 * W Then J = J + 1
                        ' The equation depends on Zload and Zend against 1.5W, and style 3 uses
                        ' the odd numbers 3, 5, 7 and 9. Example with W = 4, Zload = 10 and Zend =
                        ' 2: Zload is over 6 and Zend is under 6, so a style 2 web uses EqNum 2
                        ' and a style 3 web uses EqNum 3.
                        If Param.Zload > 1.5 * W Then
                            If Param.Zend < 1.5 * W Then
                                If Style = 3 Then
                                    EqNum = 3
                                Else
                                    EqNum = 2
                                End If
                            Else
                                If Style = 3 Then
                                    EqNum = 5
                                Else
                                    EqNum = 4
                                End If
                            End If
                        Else
                            If Param.Zend < 1.5 * W Then
                                If Style = 3 Then
                                    EqNum = 7
                                Else
                                    EqNum = 6
                                End If
                            Else
                                If Style = 3 Then
                                    EqNum = 9
                                Else
                                    EqNum = 8
                                End If
                            End If
                        End If
                        ' Equation 1 replaces 2 when the neighbour is not the first or last
                        ' element, or when the part is closed. A free edge (E = 0 or nElem + 1)
                        ' keeps equation 2.
                        If EqNum = 2 And (Part(I).Closed Or (E > 1 And E < Part(I).nElem)) Then EqNum = 1

                        ' The coefficients are built from these two ratios. Example with Fy = 50:
                        ' Kf = 1.515, C1 = 1.22 - 0.333 = 0.887 (C1·Kf = 1.34, so the cap at 1.69
                        ' does not apply), and C5 = 1.49 - 0.803 = 0.687.
                        Kf = Fy / 33
                        m = Thk / 0.075

                        C1 = 1.22 - 0.22 * Kf
                        If C1 * Kf > 1.69 Then C1 = 1.69 / Kf
                        C2 = 1.06 - 0.06 * R / Thk
                        If C2 > 1 Then C2 = 1
                        C3 = 1.33 - 0.33 * Kf
                        If C3 * Kf > 1.34 Then C3 = 1.34 / Kf
                        ' When Material.N(4) is 0, C3 takes C1's value, so C3's own formula and
                        ' its 1.34 cap take effect only when Material.N(4) > 0.
                        If Material.N(4) = 0 Then C3 = C1
                        C4 = 1.15 - 0.15 * R / Thk
                        If C4 < 0.5 Then C4 = 0.5
                        If C4 > 1 Then C4 = 1
                        C5 = 1.49 - 0.53 * Kf
                        If C5 < 0.6 Then C5 = 0.6
                        C6 = 1 + W / Thk / 750
                        If C6 > 1.2 Then C6 = 1.2
                        C7 = (1.1 - W / Thk / 665) / Kf
                        If C7 > 1 / Kf Then C7 = 1 / Kf
                        C8 = (0.98 - W / Thk / 865) / Kf
                        ' Cphi rises with the corner angle. At 90° it is 0.7 + 0.3·1 = 1, and at
                        ' 45° it is 0.7 + 0.3·0.25 = 0.775. The cap keeps angles above 90° at 1.
                        Cphi = 0.7 + 0.3 * (Ang * 2 / PI) ^ 2
                        If Cphi > 1 Then Cphi = 1

                        If EqNum = 1 Then
                            ' The 1.3 increase applies only to fastened style 4 or style 6 webs
                            ' with h/t at most 150, R/t at most 4 and a thickness of at least
                            ' 0.06.
                            Pne = Thk * Thk * Fy * C3 * C4 * Cphi * (331 - 0.61 * W / Thk) / 33 * (1 + 0.01 * N / Thk)
                            If (Style = 6 Or Style = 4) And Param.Fastened And W / Thk <= 150 And R / Thk <= 4 And Thk >= 0.06 Then Pne = Pne * 1.3
                        ElseIf EqNum = 2 Then
                            Pne = Thk * Thk * Fy * C3 * C4 * Cphi * (217 - 0.28 * W / Thk) / 33
                            ' Beyond N/t = 60 the bearing-length factor switches from the 1 +
                            ' 0.01·N/t form to 0.71 + 0.015·N/t. For example, N/t = 100 gives 2.21
                            ' instead of 2.0.
                            If N / Thk > 60 Then
                                Pne = Pne * (0.71 + 0.015 * N / Thk)
                            Else
                                Pne = Pne * (1 + 0.01 * N / Thk)
                            End If
                        ElseIf EqNum = 3 Then
                            Pne = Thk * Thk * Fy * C6 * (10 + 1.25 * Sqrt(N / Thk))
                        ElseIf EqNum = 4 Then
                            Pne = Thk * Thk * Fy * C1 * C2 * Cphi * (538 - 0.74 * W / Thk) / 33
                            If N / Thk > 60 Then
                                Pne = Pne * (0.75 + 0.011 * N / Thk)
                            Else
                                Pne = Pne * (1 + 0.007 * N / Thk)
                            End If
                        ElseIf EqNum = 5 Then
                            Pne = Thk * Thk * Fy * C5 * (0.88 + 0.12 * m) * (15 + 3.25 * Sqrt(N / Thk))
                        ElseIf EqNum = 6 Then
                            Pne = Thk * Thk * Fy * C3 * C4 * Cphi * (244 - 0.57 * W / Thk) / 33 * (1 + 0.01 * N / Thk)
                        ElseIf EqNum = 7 Then
                            Pne = Thk * Thk * Fy * C8 * (0.64 + 0.31 * m) * (10 + 1.25 * Sqrt(N / Thk))
                        ElseIf EqNum = 8 Then
                            Pne = Thk * Thk * Fy * C1 * C2 * Cphi * (771 - 2.26 * W / Thk) / 33 * (1 + 0.0013 * N / Thk)
                        ElseIf EqNum = 9 Then
                            Pne = Thk * Thk * Fy * C7 * (0.82 + 0.15 * m) * (15 + 3.25 * Sqrt(N / Thk))
                        End If

                        ' In this branch the safety and resistance factors are fixed by style and
                        ' equation and no longer come from the tables. The PhiCan substitution
                        ' made above is therefore overwritten as well.
                        If Material.N(4) > 0 Then
                            Total = "ASCE Eq. 3.3.4-" & CStr(EqNum)
                            If Style = 3 Then
                                Omega = 2.2
                                Phi = 0.7
                            Else
                                Omega = 2
                                Phi = 0.7
                            End If
                        Else
                            Total = "1999 AISI C3.4-" & CStr(EqNum)
                            If Style = 3 Then
                                Omega = 2
                                Phi = 0.8
                            ElseIf Style = 4 And EqNum = 4 Then
                                Omega = 1.8
                                Phi = 0.85
                            Else
                                Omega = 1.85
                                Phi = 0.75
                            End If
                        End If

                        ' This trace replaces the table-based text built above, listing the
                        ' fallback coefficients and the equation label.
                        Notation = "  Part " & Part(I).Name & ", element " & CStr(B) & vbNewLine
                        Notation = Notation & "    t=" & Units.DisplayLen1(Thk, 0, True, "", 0, 0) & ", m=" & Units.DisplayNone(m, "", 0, 0) & vbNewLine
                        Notation = Notation & "    k=" & Units.DisplayNone(Kf, "", 0, 0) & ", C1=" & Units.DisplayNone(C1, "", 0, 0) & ", C3=" & Units.DisplayNone(C3, "", 0, 0) & ", C5=" & Units.DisplayNone(C5, "", 0, 0) & vbNewLine
                        Notation = Notation & "    R=" & Units.DisplayLen1(R, 0, True, "", 0, 0) & ", C2=" & Units.DisplayNone(C2, "", 0, 0) & ", C4=" & Units.DisplayNone(C4, "", 0, 0) & vbNewLine
                        Notation = Notation & "    h=" & Units.DisplayLen1(W, 0, True, "", 0, 0) & ", C6=" & Units.DisplayNone(C6, "", 0, 0) & ", C7=" & Units.DisplayNone(C7, "", 0, 0) & ", C8=" & Units.DisplayNone(C8, "", 0, 0) & vbNewLine
                        Notation = Notation & "    " & CFSBase.Symbol("q") & "=" & Units.DisplayAngle(Ang, 0, True, "", 0, 0) & ", C" & CFSBase.Symbol("q") & "=" & Units.DisplayNone(Cphi, "", 0, 0) & vbNewLine
                        Notation = Notation & "    Pn=" & Units.DisplayForce(Pne, 0, True, "", 0, 0) & vbTab & Total & vbNewLine
                        Notation = Notation & "    " & CFSBase.Symbol("W") & "w=" & CStr(Omega) & ", " & CFSBase.Symbol("f") & "w=" & CStr(Phi) & vbNewLine & vbNewLine

                        ' The flags start again from empty, using the fallback limits of N/h 3.5,
                        ' an angle of 45° for every style, and R/t of 7 for style 8 or 6
                        ' otherwise.
                        Notation2 = String.Empty

                        If W / Thk > 200 Then Notation2 = Notation2 & ",h/t>200"
                        If N / Thk > 210 Then Notation2 = Notation2 & ",N/t>210"
                        If N / W > 3.5 Then Notation2 = Notation2 & ",N/h>3.5"
                        If Ang < PI / 4 - 0.001 Then Notation2 = Notation2 & ",A<45"
                        If Ang > PI / 2 + 0.001 Then Notation2 = Notation2 & ",A>90"
                        If Style = 8 Then
                            If R / Thk > 7 Then Notation2 = Notation2 & ",R/t>7"
                        Else
                            If R / Thk > 6 Then Notation2 = Notation2 & ",R/t>6"
                        End If

                    End If

                    ' Any hole larger than 0.5625 reduces Pne, whichever formula produced it. The
                    ' trace was built before this factor is applied, so its Pn value excludes it.
                    ' C7 is reused here as scratch.
                    Cut = Part(I).Element(B).Hole
                    If Cut > 0.5625 Then
                        'When the holes overlap between consecutive bearing plates
                        If J Mod 2 = 1 Then
                            ' Odd and even cases use different reductions and different minimum-N
                            ' flags. Example with Cut = 1 and W = 5: an odd J gives 1.01 - 0.065 =
                            ' 0.945, and an even J gives 0.9 - 0.0094 = 0.891. Neither is floored
                            ' at zero, and both are capped at 1.
                            C7 = 1.01 - 0.325 * Cut / W
                            If N < 1 Then Notation2 = Notation2 & ",N<1"
                        Else
                            C7 = 0.9 - 0.047 * Cut / W
                            If N < 3 Then Notation2 = Notation2 & ",N<3"
                        End If
                        If C7 > 1 Then C7 = 1
                        Pne = Pne * C7
                    End If

                    ' The first comma becomes a semicolon, so ",h/t>200,N/h>2" is stored as
                    ' ";h/t>200,N/h>2". An empty string stays empty.
                    If Len(Notation2) > 0 Then Notation2 = ";" & Mid(Notation2, 2)
                    ' Pne is the strength at the corner. Dividing by Sinphi, which is at least
                    ' 0.7071 here, raises it by up to about 1.414 to give the strength along the
                    ' load. The allowable and factored values follow from Omega and Phi, and the
                    ' same three results are added into the running sums.
                    Check.Pne(Check.nEq) = Pne
                    Check.Pn(Check.nEq) = Pne / Sinphi
                    Check.Pae(Check.nEq) = Pne / Omega
                    Check.Pa(Check.nEq) = Check.Pae(Check.nEq) / Sinphi
                    Check.QPne(Check.nEq) = Phi * Pne
                    Check.QPn(Check.nEq) = Check.QPne(Check.nEq) / Sinphi
                    Check.SPn = Check.SPn + Check.Pn(Check.nEq)
                    Check.SPa = Check.SPa + Check.Pa(Check.nEq)
                    Check.SQPn = Check.SQPn + Check.QPn(Check.nEq)
                    ' Each row holds the part index padded to 3 characters, the element number
                    ' padded to 5, the label padded to 18, then any flags.
                    Check.PeText(Check.nEq) = CStr(I).PadLeft(3) & CStr(B).PadLeft(5) & "  " & Total.PadRight(18) & Notation2
                    ' These flags record which style groups were checked. Style 3 keeps
                    ' interaction equation 2, style 4 keeps equation 3 and every other style keeps
                    ' equation 1. Equations whose flag stays False are blanked at the end.
                    If Style = 3 Then
                        WebNotation2 = True
                    ElseIf Style = 4 Then
                        WebNotation3 = True
                        If Omega > CF Then CF = Omega
                        If Phi < CG Then CG = Phi
                    Else
                        WebNotation1 = True
                    End If

                    ' Notation now holds either the table version or the fallback version of the
                    ' element's trace, never both.
                    strTrace &= Notation
                End If

Nxt_B:
            Next B
        Next I

        ' The moment strength is chosen to match the force direction: a dirY force pairs with the
        ' x-axis values. The sign of M selects between the two x-axis values and likewise between
        ' the two y-axis values.
        If Param.Dir = LoadDirections.dirY Then
            If Param.M >= 0 Then
                Check.Mn = Strength.Mnxop : Check.Ma = Strength.Maxop : Check.QMn = Strength.QMnxop
            Else
                Check.Mn = Strength.Mnxon : Check.Ma = Strength.Maxon : Check.QMn = Strength.QMnxon
            End If
        Else
            If Param.M >= 0 Then
                Check.Mn = Strength.Mnyop : Check.Ma = Strength.Mayop : Check.QMn = Strength.QMnyop
            Else
                Check.Mn = Strength.Mnyon : Check.Ma = Strength.Mayon : Check.QMn = Strength.QMnyon
            End If
        End If

        ' Notation is reused as the numeric format string. R is reused as the 9.999 display cap,
        ' and it is also the ratio used when a strength sum is not positive.
        Notation = "0.000"
        R = 9.999
        ' Eq and EqText run from 0 to 3, and only indices 1 to 3 are used. A, W, H and C8 are
        ' reused as the force ratio, the moment ratio, their sum and the limit.
        ReDim Check.Eq(3), Check.EqText(3)
        ' The factored branch uses SQPn and QMn for ASCE (Material.N(4) > 0), 1999 and 2001. Later
        ' specs use nominal SPn and Mn and fold the resistance factor into C8, with separate
        ' Canadian values under IsSpecCan.
        If IsSpecLRFD(Param.Spec) Or IsSpecLSD(Param.Spec) Then

            If Material.N(4) > 0 Then
                Check.EqText(1) = "ASCE Eq. 3.3.5-1  (P, M)  "
                ' A sum of zero means no web of any style was checked. The force ratio is then set
                ' to 9.999 instead of dividing by zero.
                If Check.SQPn > 0 Then
                    A = 1.07 * Abs(Param.P) / Check.SQPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.QMn : C8 = 1.42
            ElseIf IsSpec1999(Param.Spec) Then
                Check.EqText(1) = "AISI Eq. C3.5.2-1 (P, M)  "
                If Check.SQPn > 0 Then
                    A = 1.07 * Abs(Param.P) / Check.SQPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.QMn : C8 = 1.42
            ElseIf IsSpec2001(Param.Spec) Then
                Check.EqText(1) = "NAS Eq. C3.5.2-1 (P, M)   "
                If Check.SQPn > 0 Then
                    A = 1.07 * Abs(Param.P) / Check.SQPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.QMn : C8 = 1.42
            ElseIf SpecYear(Param.Spec) < 2016 Then
                Check.EqText(1) = "NAS Eq. C3.5.2-1 (P, M)   "
                If Check.SPn > 0 Then
                    A = 0.91 * Abs(Param.P) / Check.SPn
                Else
                    A = R
                End If
                ' For these specs the limit includes the resistance factor: 1.197 by default, or
                ' 0.9975 under IsSpecCan.
                W = Abs(Param.M) / Check.Mn : C8 = 1.197 : If IsSpecCan(Param.Spec) Then C8 = 0.9975
            Else
                Check.EqText(1) = "NAS Eq. H3-1b    (P, M)   "
                If Check.SPn > 0 Then
                    A = 0.91 * Abs(Param.P) / Check.SPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Mn : C8 = 1.197 : If IsSpecCan(Param.Spec) Then C8 = 0.9975
            End If
            ' The uncapped sum is what gets stored in Eq. The capped A, W and H serve only to keep
            ' the displayed numbers within four digits.
            H = A + W
            Check.Eq(1) = H
            If A > R Then A = R
            If W > R Then W = R
            If H > R Then H = R
            Check.EqText(1) &= A.ToString(Notation) & " + " & W.ToString(Notation) & " = " & H.ToString(Notation) & " <= " & C8.ToString(Notation)
            ' Val needs a period as the decimal mark, so the value is formatted with the invariant
            ' culture here, while the text shown uses the current culture. The Mid statement
            ' overwrites only as many characters as "> " has. Example: "<= 1.420" becomes ">
            ' 1.420" when H = 1.500.
            If Val(H.ToString(Notation, Globalization.CultureInfo.InvariantCulture)) > C8 Then Mid(Check.EqText(1), InStr(Check.EqText(1), "<="), Integer.MaxValue) = "> "
            ' Dividing by the limit makes 1.0 the pass mark for every equation. Example: H = 1.5
            ' against 1.42 is stored as 1.056.
            Check.Eq(1) /= C8
            If Material.N(4) > 0 Then
                Check.EqText(2) = "ASCE Eq. 3.3.5-2  (P, M)  "
                If Check.SQPn > 0 Then
                    A = 0.82 * Abs(Param.P) / Check.SQPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.QMn : C8 = 1.32
            ElseIf IsSpec1999(Param.Spec) Then
                Check.EqText(2) = "AISI Eq. C3.5.2-2 (P, M)  "
                If Check.SQPn > 0 Then
                    A = 0.82 * Abs(Param.P) / Check.SQPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.QMn : C8 = 1.32
            ElseIf IsSpec2001(Param.Spec) Then
                Check.EqText(2) = "NAS Eq. C3.5.2-2 (P, M)   "
                If Check.SQPn > 0 Then
                    A = 0.82 * Abs(Param.P) / Check.SQPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.QMn : C8 = 1.32
            ElseIf SpecYear(Param.Spec) < 2016 Then
                Check.EqText(2) = "NAS Eq. C3.5.2-2 (P, M)   "
                If Check.SPn > 0 Then
                    A = 0.88 * Abs(Param.P) / Check.SPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Mn : C8 = 1.314 : If IsSpecCan(Param.Spec) Then C8 = 1.095
            Else
                Check.EqText(2) = "NAS Eq. H3-2b    (P, M)   "
                If Check.SPn > 0 Then
                    A = 0.88 * Abs(Param.P) / Check.SPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Mn : C8 = 1.314 : If IsSpecCan(Param.Spec) Then C8 = 1.095
            End If
            H = A + W
            Check.Eq(2) = H
            If A > R Then A = R
            If W > R Then W = R
            If H > R Then H = R
            Check.EqText(2) &= A.ToString(Notation) & " + " & W.ToString(Notation) & " = " & H.ToString(Notation) & " <= " & C8.ToString(Notation)
            If Val(H.ToString(Notation, Globalization.CultureInfo.InvariantCulture)) > C8 Then Mid(Check.EqText(2), InStr(Check.EqText(2), "<="), Integer.MaxValue) = "> "
            Check.Eq(2) /= C8
            If Material.N(4) > 0 Then
                ' This third equation puts the moment ratio first in A and the force ratio second
                ' in W, the reverse of the first two equations. Under ASCE it uses nominal SPn and
                ' Mn rather than the factored sums.
                Check.EqText(3) = "NAS Eq. C3.5.2-3 (M, P)   "
                A = Abs(Param.M) / Check.Mn
                If Check.SPn > 0 Then
                    W = 0.85 * Abs(Param.P) / Check.SPn
                Else
                    W = R
                End If
                C8 = 1.485
            ElseIf IsSpec1999(Param.Spec) Then
                Check.EqText(3) = "AISI Eq. C3.5.2-3 (M, P)  "
                A = Abs(Param.M) / Check.Mn
                If Check.SPn > 0 Then
                    W = Abs(Param.P) / Check.SPn
                Else
                    W = R
                End If
                C8 = 1.512
            ElseIf IsSpec2001(Param.Spec) Then
                Check.EqText(3) = "NAS Eq. C3.5.2-3 (M, P)   "
                A = Abs(Param.M) / Check.Mn
                If Check.SPn > 0 Then
                    W = 0.85 * Abs(Param.P) / Check.SPn
                Else
                    W = R
                End If
                C8 = 1.485 : If IsSpecCan(Param.Spec) Then C8 = 1.32
            ElseIf SpecYear(Param.Spec) < 2016 Then
                Check.EqText(3) = "NAS Eq. C3.5.2-3 (M, P)   "
                A = Abs(Param.M) / Check.Mn
                If Check.SPn > 0 Then
                    W = 0.86 * Abs(Param.P) / Check.SPn
                Else
                    W = R
                End If
                C8 = 1.485 : If IsSpecCan(Param.Spec) Then C8 = 1.32
            Else
                Check.EqText(3) = "NAS Eq. H3-3b    (M, P)   "
                A = Abs(Param.M) / Check.Mn
                If Check.SPn > 0 Then
                    W = 0.86 * Abs(Param.P) / Check.SPn
                Else
                    W = R
                End If
                C8 = 1.485 : If IsSpecCan(Param.Spec) Then C8 = 1.32
            End If
            H = A + W
            Check.Eq(3) = H
            If A > R Then A = R
            If W > R Then W = R
            If H > R Then H = R
            Check.EqText(3) &= A.ToString(Notation) & " + " & W.ToString(Notation) & " = " & H.ToString(Notation) & " <= " & C8.ToString(Notation)
            If Val(H.ToString(Notation, Globalization.CultureInfo.InvariantCulture)) > C8 Then Mid(Check.EqText(3), InStr(Check.EqText(3), "<="), Integer.MaxValue) = "> "
            Check.Eq(3) /= C8

        Else
            ' The allowable branch uses SPa and Ma for ASCE, 1999 and 2001. Later specs use
            ' nominal SPn and Mn with C8 holding the safety-factor ratio, for example 13.3/17 =
            ' 0.782.
            If Material.N(4) > 0 Then
                Check.EqText(1) = "ASCE Eq. 3.3.5-1  (P, M)  "
                If Check.SPa > 0 Then
                    A = 1.07 * Abs(Param.P) / Check.SPa
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Ma : C8 = 1.42
            ElseIf IsSpec1999(Param.Spec) Then
                Check.EqText(1) = "AISI Eq. C3.5.1-1 (P, M)  "
                If Check.SPa > 0 Then
                    A = 1.2 * Abs(Param.P) / Check.SPa
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Ma : C8 = 1.5
            ElseIf IsSpec2001(Param.Spec) Then
                Check.EqText(1) = "NAS Eq. C3.5.1-1 (P, M)   "
                If Check.SPa > 0 Then
                    A = 1.2 * Abs(Param.P) / Check.SPa
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Ma : C8 = 1.5
            ElseIf SpecYear(Param.Spec) < 2016 Then
                Check.EqText(1) = "NAS Eq. C3.5.1-1 (P, M)   "
                If Check.SPn > 0 Then
                    A = 0.91 * Abs(Param.P) / Check.SPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Mn : C8 = 13.3 / 17
            Else
                Check.EqText(1) = "NAS Eq. H3-1a    (P, M)   "
                If Check.SPn > 0 Then
                    A = 0.91 * Abs(Param.P) / Check.SPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Mn : C8 = 13.3 / 17
            End If
            H = A + W
            Check.Eq(1) = H
            If A > R Then A = R
            If W > R Then W = R
            If H > R Then H = R
            Check.EqText(1) &= A.ToString(Notation) & " + " & W.ToString(Notation) & " = " & H.ToString(Notation) & " <= " & C8.ToString(Notation)
            If Val(H.ToString(Notation, Globalization.CultureInfo.InvariantCulture)) > C8 Then Mid(Check.EqText(1), InStr(Check.EqText(1), "<="), Integer.MaxValue) = "> "
            Check.Eq(1) /= C8

            If Material.N(4) > 0 Then
                Check.EqText(2) = "ASCE Eq. 3.3.5-2  (P, M)  "
                If Check.SPa > 0 Then
                    A = 0.82 * Abs(Param.P) / Check.SPa
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Ma : C8 = 1.32
            ElseIf IsSpec1999(Param.Spec) Then
                Check.EqText(2) = "AISI Eq. C3.5.1-2 (P, M)  "
                If Check.SPa > 0 Then
                    A = 1.1 * Abs(Param.P) / Check.SPa
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Ma : C8 = 1.5
            ElseIf IsSpec2001(Param.Spec) Then
                Check.EqText(2) = "NAS Eq. C3.5.1-2 (P, M)   "
                If Check.SPa > 0 Then
                    A = 1.1 * Abs(Param.P) / Check.SPa
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Ma : C8 = 1.5
            ElseIf SpecYear(Param.Spec) < 2016 Then
                Check.EqText(2) = "NAS Eq. C3.5.1-2 (P, M)   "
                If Check.SPn > 0 Then
                    A = 0.88 * Abs(Param.P) / Check.SPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Mn : C8 = 14.6 / 17
            Else
                Check.EqText(2) = "NAS Eq. H3-2a    (P, M)   "
                If Check.SPn > 0 Then
                    A = 0.88 * Abs(Param.P) / Check.SPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Mn : C8 = 14.6 / 17
            End If
            H = A + W
            Check.Eq(2) = H
            If A > R Then A = R
            If W > R Then W = R
            If H > R Then H = R
            Check.EqText(2) &= A.ToString(Notation) & " + " & W.ToString(Notation) & " = " & H.ToString(Notation) & " <= " & C8.ToString(Notation)
            If Val(H.ToString(Notation, Globalization.CultureInfo.InvariantCulture)) > C8 Then Mid(Check.EqText(2), InStr(Check.EqText(2), "<="), Integer.MaxValue) = "> "
            Check.Eq(2) /= C8

            If Material.N(4) > 0 Then
                Check.EqText(3) = "NAS Eq. C3.5.1-3 (M, P)   "
                A = Abs(Param.M) / Check.Mn
                If Check.SPn > 0 Then
                    W = 0.85 * Abs(Param.P) / Check.SPn
                Else
                    W = R
                End If
                C8 = 16.5 / 17.5
            ElseIf IsSpec1999(Param.Spec) Then
                Check.EqText(3) = "AISI Eq. C3.5.1-3 (M, P)  "
                A = Abs(Param.M) / Check.Mn
                If Check.SPn > 0 Then
                    W = Abs(Param.P) / Check.SPn
                Else
                    W = R
                End If
                C8 = 1
            ElseIf IsSpec2001(Param.Spec) Then
                Check.EqText(3) = "NAS Eq. C3.5.1-3 (M, P)   "
                A = Abs(Param.M) / Check.Mn
                If Check.SPn > 0 Then
                    W = 0.85 * Abs(Param.P) / Check.SPn
                Else
                    W = R
                End If
                C8 = 16.5 / 17.5
            ElseIf SpecYear(Param.Spec) < 2016 Then
                ' For the later specs the third equation keeps the force ratio in A and the moment
                ' ratio in W, unlike the earlier specs above.
                Check.EqText(3) = "NAS Eq. C3.5.1-3 (P, M)   "
                If Check.SPn > 0 Then
                    A = 0.86 * Abs(Param.P) / Check.SPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Mn : C8 = 16.5 / 17
            Else
                Check.EqText(3) = "NAS Eq. H3-3a    (P, M)   "
                If Check.SPn > 0 Then
                    A = 0.86 * Abs(Param.P) / Check.SPn
                Else
                    A = R
                End If
                W = Abs(Param.M) / Check.Mn : C8 = 16.5 / 17
            End If

            H = A + W
            Check.Eq(3) = H
            If A > R Then A = R
            If W > R Then W = R
            If H > R Then H = R
            Check.EqText(3) &= A.ToString(Notation) & " + " & W.ToString(Notation) & " = " & H.ToString(Notation) & " <= " & C8.ToString(Notation)
            If Val(H.ToString(Notation, Globalization.CultureInfo.InvariantCulture)) > C8 Then Mid(Check.EqText(3), InStr(Check.EqText(3), "<="), Integer.MaxValue) = "> "
            Check.Eq(3) /= C8

        End If

        ' An equation is blanked to empty text and a zero value when no element of its style group
        ' was checked, even though its ratio was computed.
        If Not WebNotation1 Then Check.EqText(1) = String.Empty : Check.Eq(1) = 0
        If Not WebNotation2 Then Check.EqText(2) = String.Empty : Check.Eq(2) = 0
        If Not WebNotation3 Then Check.EqText(3) = String.Empty : Check.Eq(3) = 0
        ' When no element was checked at all, Eq(1) is set to 9.999 so that the result does not
        ' read as an easy pass.
        If Check.SPa = 0 And Check.Eq(1) = 0 And Check.Eq(2) = 0 And Check.Eq(3) = 0 Then Check.Eq(1) = R

    End Sub

End Class
End Namespace
