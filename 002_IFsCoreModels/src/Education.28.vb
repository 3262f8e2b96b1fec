' Converts between cycle-level education measures (intake, enrollment, survival and graduates)
' under a model in which a fixed share g drops out at every grade. Under that model, survival over
' a cycle of n grades is (1-g)^(n-1) and graduates are intake times (1-g)^n. CalcSurvfromIntkNEnr
' derives survival from an enrollment-to-intake ratio, and CalcGRateFromSurvNIntk turns survival
' and intake into a graduate count. ReconcileSec_New makes a cycle's previous completion, gross
' enrollment, transition and graduation rates agree with each other, adjusting only rates whose
' FromData flag is not set. It rewrites these rates through its ByRef arguments, so callers read
' the adjusted values back.
Imports System.Net.WebRequestMethods
Imports System.Security.Cryptography
Imports System.Transactions
Imports IFs.Core.DataAccess.EF
Imports IFs.Core.DataAccess
Imports IFs.Data
Imports Microsoft.VisualBasic.Logging
Imports System.Runtime.Intrinsics.X86
Imports System.Data.Common
Imports NLog
Partial Public Module Education

    Partial Public Class EDUAggregator
        Inherits Commons.DefaultSumAggregator

        ''' <summary>
        ''' Returns survival as a percentage. The enrollment-to-intake ratio is raised to
        ''' 1/gradefactor-divisor to get a per-grade dropout share, and the complement is compounded
        ''' over lencycle-1 grades.
        ''' </summary>
        Private Function CalcSurvfromIntkNEnr(lencycle As Single?, Intk As Single?, Enr As Single?) As Single?
            Dim thres As Single = 0
            Dim survfromIntkRateEq As Double?
            Dim nexptravel_new As Double?
            Dim enr_intake_ratio As Double?
            Dim reformvar As Double?
            Dim gradefactor As Double ''Only grades 0-2 are considered now, could revise
            Dim SF As Single? ''surving ratio in grades 0-2
            Dim CycleL2 As Single? 'set length of cycle start to grade 2
            Dim one As Double = 1 ' Parameters
            Dim two As Double = 1 ' Parameters
            enr_intake_ratio = Enr / Intk
            CycleL2 = lencycle - 1
            nexptravel_new = 0.5 * (CycleL2)
            ' two holds 1, so the divisor is at least 1. For example, lencycle 6 gives
            ' floor(2.5)=2 and an exponent of 0.5, so Enr 80 and Intk 100 give 0.8^0.5≈0.894.
            gradefactor = one / Amax(two, Math.Floor(CSng(nexptravel_new)))
            reformvar = enr_intake_ratio ^ (gradefactor)
            survfromIntkRateEq = 1 - reformvar
            ' If enrollment exceeds intake, the ratio is above 1 and the dropout share goes
            ' negative. It is floored at thres (0), which yields 100% survival.
            SF = Amax(thres, CSng(survfromIntkRateEq))
            reformvar = 1 - SF
            CycleL2 = lencycle - 1
            ' Continuing the example, 0.894^5≈0.572, so the function returns about 57.2.
            reformvar = reformvar ^ (CycleL2)
            SF = CSng(100 * reformvar)
            CalcSurvfromIntkNEnr = SF
        End Function
        ''' <summary>
        ''' Derives a graduate count by applying per-grade survival shares to Intk. Surv is a
        ''' percentage. r has slots 0 to 10, so lencycle can be at most 10.
        ''' </summary>
        Private Function CalcGRateFromSurvNIntk(lencycle As Single?, Surv As Single?, Intk As Single?, Optional GradeDiff As Integer = 0) As Single?
            Dim wh As Integer
            Dim r() As Single? = New Single?(10) {}
            Dim power As Double?
            Dim complement_of_SuGraderate As Double?

            'Track the correct exponents
            Dim r_pow_g As Single?

            Dim top3 As Single? 'only affects the transition equation, need to consider longer grades in 1st cycle higher ed
            Dim gmurate As Single? ' grade modification used if schools reporting non-standard grade separations under pre-K and/or K.
            Dim thres As Single = 0
            Dim SG As Single? ''SurGradeRate
            Dim SF As Double? ''SurFracRate
            ' With a grade difference, the first grade gets twice the uniform dropout share,
            ' capped at 0.5. The remaining lencycle-2 grades share whatever survival is left after
            ' the first grade is removed.
            If GradeDiff > 0 Then
                Dim sty As Single = 0

                SF = Surv / 100
                r_pow_g = 1 / (lencycle - 1)
                power = (SF ^ r_pow_g)
                complement_of_SuGraderate = 1 - power
                r(1) = Amax(sty, CSng(complement_of_SuGraderate))
                r(1) = Amin(0.5F, r(1) * 2)
                gmurate = 1 - r(1)
                ' This is the survival fraction still to be spread over the later grades once the
                ' first grade's loss is divided out.
                top3 = (Surv / gmurate) / 100
                r_pow_g = 1 / (lencycle - 2)
                power = (top3 ^ r_pow_g)
                complement_of_SuGraderate = 1 - power
                SG = Amax(thres, CSng(complement_of_SuGraderate))
                wh = 1

                top3 = Intk
                ' Pass wh multiplies by the dropout of grade wh-1. The first pass uses r(1), and
                ' later passes use SG. The final line applies grade lencycle as well, so the
                ' result is Intk·(1-r(1))·(1-SG)^(lencycle-1).
                For wh = 2 To CInt(lencycle)
                    r(wh) = SG
                    top3 = top3 * (1 - r(wh - 1))
                Next
                CalcGRateFromSurvNIntk = top3 * (1 - r(CInt(lencycle)))

            Else
                Dim sty As Single = 0

                SF = Surv / 100
                r_pow_g = 1 / (lencycle - 1)
                power = (SF ^ r_pow_g)
                complement_of_SuGraderate = 1 - power
                SG = Amax(sty, CSng(complement_of_SuGraderate))
                ' Example: Surv 81 and lencycle 3 give 0.81^0.5=0.9 and SG=0.1, so Intk 100
                ' returns 100·0.9^3=72.9.
                Dim CycleSum As Double? = Intk
                CycleSum = CycleSum * ((1 - SG) ^ lencycle)
                CalcGRateFromSurvNIntk = CSng(CycleSum)
            End If

        End Function
        ''' <summary>
        ''' Rates are percentages. PrevEnrGrossRate defaults to 9999, so the upper limit it places
        ''' on PrevCompletionRate has no effect unless a value is passed.
        ''' </summary>
        Private Sub ReconcileSec_New(sCtry As String, lencycle As Integer, EnrGrossRateFromData As Boolean,
                                     TransitionRateFromData As Boolean, GradRateFromData As Boolean,
                                     ByRef PrevCompletionRate As Single?,
                                     ByRef EnrGrossRate As Single?,
                                     ByRef TransitionRate As Single?,
                                     ByRef GradRate As Single?,
                                     Optional PrevEnrGrossRate As Single? = 9999)
            Dim i As Single
            Dim SurvRate As Single?
            Dim prevmeasureob As Double?
            Dim crate As Single?

            Dim GradeRate As Single?
            Dim gradest As Single?
            Dim junk As Double?
            Dim prevmeasure As Double?
            ''-------------------------------------------------------------------------------But also may be "data" problems, so we'll bound what moves we want to force.
            'In principle, PrevEnrGrossRate1 should be after the calls to the ReconcileSec call...
            If PrevCompletionRate < EnrGrossRate Then PrevCompletionRate = Amin(PrevEnrGrossRate - 1, (PrevCompletionRate + EnrGrossRate) / 2)
            'TO catch if earlier steps were still inconsistent?
            crate = Amax(2, PrevCompletionRate * TransitionRate / 100)
            ' crate is the cycle's intake: previous completers times the transition share, floored
            ' at 2. Graduates are kept at least 1 below both the intake and the enrollment.
            GradRate = Amin(crate - 1, GradRate)
            EnrGrossRate = CSng(AMAX(1.5, EnrGrossRate))
            GradRate = Amin(EnrGrossRate - 1, GradRate)
            ' Solves GradRate/crate = (1-g)^lencycle for the per-grade dropout g. For example,
            ' crate 100, GradRate 64 and lencycle 2 give g=0.2 and SurvRate=80.
            GradeRate = GradRate / crate
            prevmeasure = 1 / lencycle
            prevmeasure = GradeRate ^ (prevmeasure)
            prevmeasure = 1 - prevmeasure
            GradeRate = CSng(prevmeasure)
            prevmeasure = (1 - GradeRate) ^ (lencycle - 1)
            SurvRate = CSng(100 * prevmeasure)
            ' The intake implied by survival and enrollment is compared with crate. A gap of more
            ' than 10 points triggers a correction.
            prevmeasureob = CalcIntakeFromSurvEnr(lencycle, SurvRate, EnrGrossRate, 2, 0, 0)
            junk = prevmeasureob
            junk = junk - crate
            i = CSng(junk)

            If Math.Abs(i) > 10 Then
                If EnrGrossRateFromData Then
                    If Not GradRateFromData Then
                        ''transition may be either known (assumed given most of time) or not, if not, it is search-constrained 
                        If i > 0 Then
                            ' A positive gap raises graduates to at least crate-5. A negative gap
                            ' lowers them by 5, but not below 5. Survival and implied intake are
                            ' then recomputed.
                            GradRate = Amax(crate - 5, GradRate)
                        Else
                            GradRate = Amax(5, GradRate - 5)
                            ''If Iact < 0, then EN < Act (not shown) and Act > DR, so lower end of search for DR
                        End If
                        GradeRate = GradRate / crate
                        prevmeasure = 1 / lencycle
                        prevmeasure = GradeRate ^ (prevmeasure)
                        prevmeasure = 1 - prevmeasure
                        GradeRate = CSng(prevmeasure)
                        prevmeasure = (1 - GradeRate) ^ (lencycle - 1)
                        SurvRate = CSng(100 * prevmeasure)
                        prevmeasureob = CalcIntakeFromSurvEnr(lencycle, SurvRate, EnrGrossRate, 2, 0, 0)
                    End If

                    ' A transition rate from data is only moved halfway toward the implied intake.
                    ' Otherwise it takes the implied value outright, capped at 99 in both cases.
                    If TransitionRateFromData Then
                        TransitionRate = CSng(Amin(99, ((prevmeasureob + crate) / 2) / PrevCompletionRate * 100))
                    Else
                        TransitionRate = CSng(Amin(99, prevmeasureob / PrevCompletionRate * 100))
                        ''transition may be either known (assumed given most of time) or not, if not, it is search-constrained
                    End If
                    crate = PrevCompletionRate * TransitionRate / 100
                    prevmeasure = GradRate / crate
                    prevmeasure = prevmeasure ^ (1 / lencycle)
                    prevmeasure = 1 - prevmeasure
                    GradeRate = CSng(prevmeasure)
                    prevmeasure = (1 - GradeRate) ^ (lencycle - 1)
                    SurvRate = CSng(100 * prevmeasure)
                Else
                    ' When enrollment is not from data, it is derived from intake and survival
                    ' instead, bounded to 5..150.
                    EnrGrossRate = CSng(AMAX(5, AMIN(150, CalcEnrfromIntakeNSurv(lencycle, crate, SurvRate))))
                End If
            End If

            ' Equals crate·(1-g)^lencycle, which matches GradRate when no correction happened. In
            ' the example this is 100·0.8·0.8=64, so averaging leaves 64 unchanged.
            gradest = crate * SurvRate / 100 * (1 - GradeRate)
            gradest = AMAX(5, AMIN(150, gradest))
            GradRate = (GradRate + gradest) / 2

        End Sub


    End Class

End Module
