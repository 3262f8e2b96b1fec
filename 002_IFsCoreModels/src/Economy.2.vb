' Sets up the economy model's base year. It allocates the per-region and per-sector working
' arrays, then loads input-output and labor coefficient tables from the IFs2Context database. It
' then derives, for each region, base-year consumption, value added, GDP, supply, labor,
' informality and capital figures before handing control to ifsECOAllYears. The work runs in fixed
' passes: coefficient tables first, then a per-region loop over the base data record, then world
' totals and benchmarks, then Cobb-Douglas capital and growth rates, then trade and price bases.
' Every pass reads and writes module-level arrays, and later passes rely on values the earlier
' ones leave behind, such as WGDP, CDALF, VADD and LABS, so the order of the passes must be kept.
#Region "Imports"

Option Explicit On

Imports IFs.Core.Models.Commons
Imports IFs.Core.Models.DeclareVars
Imports IFs.Data
Imports Microsoft.EntityFrameworkCore
Imports NLog
Imports System.Collections.Generic
Imports System.Linq

#End Region

Partial Public Module Economy

#Region "Methods"

   ''' <summary>
   ''' First-year initialiser for the economy module. Everything it computes lands in shared module
   ''' arrays rather than being returned, and it ends by running ifsECOAllYears with these base
   ''' values in place.
   ''' </summary>
   Public Sub ifsECO1FirstYear(ByVal context As IForecastContext)

       ' Loop counters for the coefficient loading. They are copied into locals so the LINQ
       ' predicates below compare against plain integers.
       Dim SerMotrix As Integer
       Dim SerRow As Integer
       Dim gdpFuncVal As Single
       Dim skilledShareVal As Single
       Dim sFunc As String

' VB array bounds are upper indices, so New Single(NR) gives NR+1 zeroed slots, and the code
' indexes regions and sectors from 1. gSAM holds one NSec×NSec intermediate-flow table per region
' for each forecast year. Every allocation here must come before the loops below, which write into
' these arrays by index. Running the method again replaces any earlier contents with zeros.
EIO:
33000:       gSAM = New Single(LastYear - FirstYear + 1, NR, NSec, NSec) {}
       EntrepotEconomy = New Single(NR) {}


       'Operate on Economy
34000:       SCurActRGDP = New Single(NR) {}

       SSCurActRGDP = New Single(NR) {}

35000:       Cost = New Single(NR, NSec) {}
36000:       ints = New Single(NR, NSec) {}

37000:       MARKUP = New Single(NR, NSec) {}

38000:       COSTI = New Single(NR, NSec) {}

       ' Trade propensities: xkav and mkav are the export and import ratios set in the trade pass
       ' near the end, and sxkav and smkav keep floored copies of them.
       xkav = New Single(NR, NSec) {}
       mkav = New Single(NR, NSec) {}
       sxkav = New Single(NR, NSec) {}
       smkav = New Single(NR, NSec) {}

       ImportRI = New Single(NR) {}
       SImportr = New Single(NR) {}
       SPPPCONV = New Single(NR) {}

48000:       XKAVMAX = New Single(NR, NSec) {}
       ' Upper bounds derived from the base-year trade ratios; each is filled once per region and
       ' sector in the final pass.
       MKAVMax = New Single(NR, NSec) {}
49000:       XKAVMAXGDP = New Single(NR, NSec) {}
       MKAVMAXGDP = New Single(NR, NSec) {}

51000:       ims = New Single(NR, NSec) {}

52000:       IXS = New Single(NR, NSec) {}

53000:       szs = New Single(NR, NSec) {}
54000:       sszs = New Single(NR, NSec) {}

56000:        IDBase = New Single(NR, NSec) {}
56100:        smoothdbase = New Single(NR, NSec) {}

57000:       INTSF = New Single(NR, NSec) {}

       xc = New Single(NR, NSec) {}

58000:       md = New Single(NR, NSec) {}

63000:       SST = New Single(NR, NSec) {}
       ' Market-supply bases per region and sector; SST, SSTS and sstphys are all seeded from ST
       ' in the final pass.
       sstphys = New Single(NR, NSec) {}

66000:       ExcessSt = New Single(NR) {}

67050:       SMARKU = New Single(NR, NSec) {}

68160:       SGDP = New Single(NR) {}

68500:       sgdprpa = New Single(NR) {}
       sgdpp = New Single(NR) {}

73000:       SKS = New Single(NR, NSec) {}

75000:       spri = New Single(NR, NSec) {}

76000:       shom = New Single(NR) {}

89500:       cda = New Single(NR, NSec) {}
89800:       tef = New Single(NR, NSec) {}

       ' Holds igdprcor after the growth-rate correction in the capital pass.
       sIGDPRCor = New Single(NR) {}

       SRANDDEXP = New Single(NR) {}

91020:       SSPREN = New Single(NR) {}

91110:       SmVadd = New Single(NR, NSec) {}

91130:       SExRate = New Single(NR) {}
91440:       SSTS = New Single(NR, NSec) {}

111500:      sectorgr = New Single(NR, NSec) {}

116000:      GDPI = New Single(NR) {}

       labsf = New Single(NR, NSec) {}

       TotalConR = New Single(NR) {}

       'Outputs
       StBase = New Single(NR, NSec) {}

       sVADD = New Single(NR, NSec) {}
       'End Outputs
       zsp = New Single(NR, NSec) {}
       'Inputs
       MovAvgMS = New Single(NR, NSec) {}

       'End Inputs
       'Outputs
       VaddShrAgGDPI = New Single(NR) {}
       SectorGrAgAdj = New Single(NR) {}

       ' Third index holds the skill group; only groups 1 and 2 are written in this method.
       LABDEMSI = New Single(NR, NSec, 2) {}

       SSVADD = New Single(NR, NSec) {}

       'End Operate on Economy
       sLAPOPR = New Single(NR) {}

       'Operate on Labor
       LABUNEMPRi = New Single(NR) {}
       LabWageSexRatI = New Single(NR) {}
       LabUnEmpRateTarget = New Single(NR) {}
       LabSD_RI = New Single(NR) {}
       sLabUnEmplDeviation = New Single(NR) {}

       mullw = New Single(NR) {}

       sLABWAGEIND = New Single(NR) {}

       MullSmooth = New Single(NR) {}


       LabVADDRI = New Single(NR, NSec) {}
       sLABS = New Single(NR, NSec) {}

       ' Snapshot of LABCOEFFS for skill groups 1 and 2, taken after LaborF fills them.
       sLABCOEFFS = New Single(NR, NSec, 2) {}
       'End Operate on Labor

       slabwageimpact = New Single(NR) {}

       'Inputs

       LabDemShift = New Single(NR) {}
       ' Indexed by NGender; filled by copying LABPARR for every gender slot.
       LabParRI = New Single(NR, NGender) {}
       sLABPARR = New Single(NR, NGender) {}

       LaborAgeScaleFacI = New Single(NR) {}
       FemParTar = New Single(NR) {}

       INTRI = New Single(NR) {}
       SIntr = New Single(NR) {}

       'End Input
       xprclag = New Single(NR, NSec) {}
       mprclag = New Single(NR, NSec) {}

       'End Inputs
       SGDPPOTPCDALF = New Single(NR) {}
       FunctionRatioPPP = New Single(NR) {}
       CDALFi = New Single(NR) {}

       StRatio = New Single(NR) {}
       SStRatio = New Single(NR) {}
       GDPPCI = New Single(NR) {}
       GDPPCIP = New Single(NR) {}
       iGDPPCP = New Single(NR) {}

       LaPopRI = New Single(NR) {}

       SmoothGDPR = New Single(NR) {}
       SmoothGDPRPAR = New Single(NR) {}

       labwageimpactmul = New Single(NR) {}

       SmoothLabR = New Single(NR) {}
       SLab = New Single(NR) {}

       SClimEconImp = New Single(NR) {}
       ClimEconImpI = New Single(NR) {}

       ' Index order here is region, skill, sector, unlike the labor arrays above that put sector
       ' before skill.
       SmLabCoefChng = New Single(NR, 2, NSec) {}
       ' Per-region technical coefficients from EIOMat; AMatCountry below holds the raw database
       ' coefficients instead.
       AMat = New Single(NR, NSec, NSec) {}
       senrgdp = New Single(NR) {}
       femshrlabi = New Single(NR) {}

       SFemShrLab = New Single(NR) {}

       alphas = New Single(NR, NSec) {}

       yearseddiff = New Single(NR) {}

       sedyrsag15 = New Single(NR) {}

       EDYRSAG15I = New Single(NR) {}

       UNEMPR = New Single(NR) {}
       UNEMPL = New Single(NR) {}

       POP15to65RatioI = New Single(NR) {}
       PerSkilledI = New Single(NR) {}

       PerSkilledAdj = New Single(NR) {}

       'Output
       WAGES = New Single(NR, NSec) {}

       CAPCOS = New Single(NR, NSec) {}

       SEconFree = New Single(NR) {}
       SFreedom = New Single(NR) {}

       ' labtab is sector × skill (1 or 2) × matrix, and iotab is row sector × column sector ×
       ' matrix. Both are filled from the database and then consumed by Lab_Fit_Power.
       labtab = New Single(NSec, 2, NIOMatrices) {}
       iotab = New Single(NSec, NSec, NIOMatrices) {}

       RemitPerWorkerIn = New Single(NR) {}
       RemitPerWorkerOut = New Single(NR) {}
       SGDPR = New Single(NR) {}


       labfunc_slope = New Single(NSec, 2) {}
       labfunc_intercept = New Single(NSec, 2) {}
       kgrocomps = New Single(NSec) {}

53030:       LKStruct = New Single(NSec) {}


       ' Filled from the Ints fields of each region's base record.
       AMatCountry = New Single(NR, NSec, NSec) {}

       'Operate on Economy
       SLIFEXP = New Single(NR) {}
       SLIFEXPSlow = New Single(NR) {}

       SGoveffect = New Single(NR) {}
       sgovcorrupt = New Single(NR) {}


34400:       labsupi = New Single(NR) {}
34500:       hhinci = New Single(NR) {}
34600:       labsups = New Single(NR) {}

       iCostChangeFac = New Single(NR) {}

       sICTCYBBENTOTCUM = New Single(NR) {}
       sICTCYBRISKTOTCUM = New Single(NR) {}

       secoenx = New Single(NR) {}
       secoenpri = New Single(NR) {}

       secodemocpolity = New Single(NR) {}
       secogem = New Single(NR) {}
       secoythbulge = New Single(NR) {}

       'End Operate on Economy

       IDK = New Single(NR, NSec) {}
       sidk = New Single(NR, NSec) {}


       VaddPreCaput = New Single(NR, NSec) {}

       SCaputImp = New Single(NR, NSec) {}
       SClimImp = New Single(NR) {}


       snumnwp = New Single(NR) {}

       numnwpmin = New Single(NR) {}

       SPredNUMNWP = New Single(NR) {}

       GOVINDSECURMa = New Single(NR) {}
       SGOVINDSECUR = New Single(NR) {}

       RatioGDP2011to2005GDP = New Single(NR) {}
       '2905

       inumnwpgrecon = New Single(NR) {}

       INUMNWPEcon = New Single(NR) {}

       InfraIModI = New Single(NR) {}

       WorldVadd = New Single(NR) {}
       WorldVaddWP = New Single(NR) {}


       'Outputs

       xwbflowsI = New Single(NR, 5) {}

       '2940
       sgds = New Single(NR, NGovExp) {}

       'End Operate on Economy

       SWP = New Single(NSec) {}

       'Operate on Economy

       VADDRPA = New Single(NR, NSec) {}
       GDPPOTRPA = New Single(NR) {}
       SHLSTUNT = New Single(NR) {}
       SumHLYLDWork = New Single(NR) {}
       SSumHLYLDWork = New Single(NR) {}
       '3049
       SMILEXPSTOCK = New Single(NR) {}
       'End Operate on Economy
       slks = New Single(NSec) {}


       sEDSECLOWRVOCTot = New Single(NR) {}
       sEDSECUPPRVOCTot = New Single(NR) {}

       sEdTerGrSciEn = New Single(NR) {}
       sEdQualAg15 = New Single(NR) {}

       sgovbuscost = New Single(NR) {}

       GDPInformShrShift = New Single(NR) {}
       informallabgdpratRI = New Single(NR) {}

       GDPShadowShrShift = New Single(NR) {}
       informallabgdpshadowratRI = New Single(NR) {}
       sgovbusregind = New Single(NR) {}
       sLabInformShr = New Single(NR) {}


       LABINFORMPCNTINFFemShare = New Single(NR) {}
       LABINFORMPCNTNONINFFemShare = New Single(NR) {}
       LABINFORMPCNTINFTotShift = New Single(NR) {}
       sgovhhtrn = New Single(NR) {}
       sfirmtaxr = New Single(NR) {}
       ssGDP = New Single(NR) {}


       labinformshrshift = New Single(NR) {}

       sgdpr1 = New Single(NR) {}

       GDPICyb = New Single(NR) {}
       ICTGrowthCumCompound = New Single(NR) {}
       ICTSurplusCumCompound = New Single(NR) {}
       ICTIndexB4Mul = New Single(NR) {}
       sGDPPCP = New Single(NR) {}
       sGDPPC = New Single(NR) {}
       ' Index order is region, skill, sector.
       LabCoeffAdjFac = New Single(NR, 2, NSec) {}
       iLabCoeffAdjFac = New Single(NR, 2, NSec) {}
       LabCoeffs_pre_adj = New Single(2) {}
       LabCoeffs_pre_adj = New Single(2) {}
       LabDems_pre_adj = New Single(2) {}
       LabDems_pre_adj = New Single(2) {}
       LABSUPSkilledRI = New Single(NR) {}
       ' Allocated as Double, unlike its neighbours; it holds the ratio of observed employment to
       ' coefficient-implied employment.
       LabDemsAdjFac = New Double(NR, NSec, NSkill) {}

       sShr_Rural = New Single(NR) {}
       sShr_Agri = New Single(NR) {}
       iShr_Rural = New Single(NR) {}
       iShr_Agri = New Single(NR) {}
       schng_Agri = New Single(NR) {}
       Schng_Rural = New Single(NR) {}

       iLabWageSk = New Single(NR, NSkill) {}
       iLABINFORMSHR = New Single(NR) {}
       labinfaddurbfrac = New Single(NR) {}
       sLabInformShr = New Single(NR) {}
       sLabInformShrReg = New Single(NR) {}

       iLabInfEducTerm = New Single(NR) {}

       iLabInfTransTerm = New Single(NR) {}

       iLabInfBusRegTerm = New Single(NR) {}

       iLabInfFirmTaxTerm = New Single(NR) {}

       ' SMS keeps the base imports; SXS is written only for entrepot sectors in the trade pass.
       SMS = New Single(NR, NSec) {}
       SXS = New Single(NR, NSec) {}
       iAgINTSFlows = New Single(NR) {}
       AgINTSFlows = New Single(NR) {}
       iINTSAg = New Single(NR) {}


       smbase = New Single(NR, NSec) {}
       mbasediff = New Single(NR, NSec) {}
       xabsmod = New Single(NR, NSec) {}
       SENP2 = New Single(NR, 6) {}
       iXARMSTOGDP = New Single(NR) {}
       iMARMSTOGDP = New Single(NR) {}

       SI = New Single(NR) {}

      ' bGDPPCPExogenous is reset here because the exogenous GDPPCP step tests it after passing it
      ' to ReplaceVarWithExogenousForecastxReg, so a value left from an earlier run must not carry
      ' over.
      Ntypes = 30
      bGDPPCPExogenous = False

       ' FirstOrDefault returns a default pair with Key 0 when no bucket matches, so a missing
       ' region leaves USAidx at 0 rather than throwing.
       USAidx = AMAX(
           context.GetDimension(DimensionType.Region).Buckets.FirstOrDefault(
               Function(SS) SS.Value.Equals("United States of America")).Key, 0)

       ' A value of 0 or less means the first name was absent, so the second region name is tried
       ' as the fallback.
       If USAidx <= 0 Then
           USAidx = AMAX(
               context.GetDimension(DimensionType.Region).Buckets.FirstOrDefault(
               Function(SS) SS.Value.Equals("US-California")).Key, 0)
       End If

       'Load labor scaling values
       'labtab as global
       'index 1: AG, NM, MN, SR, IC
       'index 2: Skilled, Unskilled
       'index 3: IO Matrices n+1
       Dim labIdx As Integer = 1


       ' Separate database context for the coefficient tables; the Using block disposes it before
       ' the per-region data load opens its own.
       Using dbIFs2 As IFs2Context = New IFs2Context()
           Dim dictLaborCoefs As Dictionary(Of String, IOLabC)

           ' HistoricMode picks the historic or the current coefficient table. ToDictionary raises
           ' an exception if two rows share the same Coefficient key.
           If context.HistoricMode Then
               dictLaborCoefs = dbIFs2.IOLaborCoefsHist.ToDictionary(Function(grp) grp.Coefficient, Function(grp) DirectCast(grp, IOLabC))
           Else
               dictLaborCoefs = dbIFs2.IOLaborCoefs.ToDictionary(Function(grp) grp.Coefficient, Function(grp) DirectCast(grp, IOLabC))
           End If

           ' Each matrix number m reads its row-sector coefficients and the labor rows keyed
           ' Skilled m and Unskilled m, because labIdx advances once per matrix in step with
           ' SerMotrix.
           For SerMotrix = 1 To NIOMatrices
               For row = 1 To NSec

                   SerRow = row

                   Dim cm As IOMatCalc

                   ' Single requires exactly one row for each matrix and row-sector pair; zero or
                   ' several matching rows raise an exception.
                   If context.HistoricMode Then
                       cm = dbIFs2.IOMatricesCalcHist.Where(Function(g) g.Matrix = SerMotrix And g.RowSector = SerRow).Single()
                   Else
                       cm = dbIFs2.IOMatricesCalc.Where(Function(g) g.Matrix = SerMotrix And g.RowSector = SerRow).Single()
                   End If

                   If cm Is Nothing Then
                       Dim ioMsg As String = "IO coefficients for matrix " & SerMotrix.ToString & ", SerRow "
                       ioMsg = ioMsg & SerRow.ToString & " not found"
                       If bShowMsg Then Debug.Print(ioMsg)
                       Continue For
                   End If

                   ' Only columns 1 to 6 are filled, one per sector field of the record, whatever
                   ' the value of NSec.
                   iotab(row, 1, SerMotrix) = cm.AGSector.Value
                   iotab(row, 2, SerMotrix) = cm.PESector.Value
                   iotab(row, 3, SerMotrix) = cm.RMSector.Value
                   iotab(row, 4, SerMotrix) = cm.MNSector.Value
                   iotab(row, 5, SerMotrix) = cm.SRSector.Value
                   iotab(row, 6, SerMotrix) = cm.ICSector.Value

               Next row

               'get the labor characteristic
               labtab(1, 1, SerMotrix) = dictLaborCoefs($"Skilled{labIdx}").AGSector.GetValueOrDefault()
               ' A missing Skilled or Unskilled key makes the dictionary indexer raise
               ' KeyNotFoundException; a present key with a null sector value gives 0 through
               ' GetValueOrDefault.
               labtab(2, 1, SerMotrix) = dictLaborCoefs($"Skilled{labIdx}").PESector.GetValueOrDefault()
               labtab(3, 1, SerMotrix) = dictLaborCoefs($"Skilled{labIdx}").RMSector.GetValueOrDefault()
               labtab(4, 1, SerMotrix) = dictLaborCoefs($"Skilled{labIdx}").MNSector.GetValueOrDefault()
               labtab(5, 1, SerMotrix) = dictLaborCoefs($"Skilled{labIdx}").SRSector.GetValueOrDefault()
               labtab(6, 1, SerMotrix) = dictLaborCoefs($"Skilled{labIdx}").ICSector.GetValueOrDefault()
               ' The threshold for each matrix is taken from the Skilled row only.
               iothresh(SerMotrix) = dictLaborCoefs($"Skilled{labIdx}").Threshold.GetValueOrDefault()

               labtab(1, 2, SerMotrix) = dictLaborCoefs($"Unskilled{labIdx}").AGSector.GetValueOrDefault()
               labtab(2, 2, SerMotrix) = dictLaborCoefs($"Unskilled{labIdx}").PESector.GetValueOrDefault()
               labtab(3, 2, SerMotrix) = dictLaborCoefs($"Unskilled{labIdx}").RMSector.GetValueOrDefault()
               labtab(4, 2, SerMotrix) = dictLaborCoefs($"Unskilled{labIdx}").MNSector.GetValueOrDefault()
               labtab(5, 2, SerMotrix) = dictLaborCoefs($"Unskilled{labIdx}").SRSector.GetValueOrDefault()
               labtab(6, 2, SerMotrix) = dictLaborCoefs($"Unskilled{labIdx}").ICSector.GetValueOrDefault()
               ' Keeps the dictionary key in step with SerMotrix; matrix 3, for example, reads
               ' Skilled3 and Unskilled3.
               labIdx += 1
           Next SerMotrix
       End Using

       'End Load labor scaling values

       Lab_Fit_Power(iothresh, labtab, labfunc_slope, labfunc_intercept)

       ' Reset before the region loop, which adds each region's PFD-based GDP to it.
       WGDP = 0


       For j = 1 To NSec
           ' Keeps each lks between 0.001 and 100. The capital pass later uses 1 / AMAX(5, lks),
           ' so it also needs lks to be positive.
           lks(j) = AMAX(0.001, Amin(lks(j), 100.0F))
           ' Worked example: with lks 3 and keqshr 15, the divisor is 1 - 0.10005 = 0.89995, so
           ' LKStruct is about 3.333.
           LKStruct(j) = lks(j) / (1 - 0.00667 * keqshr)
       Next j
       ' Bounding dstl to [0.001, 1] caps every base-year ST at StBase or below.
       dstl = AMAX(0.001, Amin(dstl, 1))
       Dim dfUSA As KeyValuePair(Of Short, String)() = context.GetDimension(DimensionType.Region).Buckets.Where(
                                                                    Function(g) g.Value = "United States of America").ToArray()

       Dim df As Boolean
       ' df chooses which region name marks TechLeadRegion and the two ratio constants inside the
       ' region loop.
       If dfUSA.Count > 0 Then
           df = True
       Else
           df = False
       End If

1000:        sc = New Single(NR) {}
       Using dbIFs2 As IFs2Context = New IFs2Context()

           ' Base records are stored by their Number field, so grp(n) lines up with region n. A
           ' region with no record leaves grp(n) as Nothing.
           Dim grp(NR) As GTAPIOAggReg

           If context.HistoricMode Then
               For Each ioc In dbIFs2.IFsIOCoefCalcBaseFullHist
                   grp(ioc.Number) = ioc
               Next
           Else
               For Each ioc In dbIFs2.IFsIOCoefCalcBaseFull
                   grp(ioc.Number) = ioc
               Next
           End If

           Dim s As GTAPIOAggReg


           ' Main base-year pass: each region's totals, input-output flows, value added, supply,
           ' labor, informality and CD alpha.
           For n = 1 To NR 'NR country loop
               s = grp(n)

               '57000 'Load the base year for the consumption of each j-sector in each i-country, 

               C(n) = 0
               GOVCON(n) = 0
               I(n) = 0
               GDP(n) = 0
               For j = 1 To NSec
                   ' tef starts at 1 for every sector, so the Cobb-Douglas scale in the capital
                   ' pass carries no technology factor in the base year.
                   tef(n, j) = 1
                   TEFF(n, j) = tef(n, j)
                   C(n) = C(n) + CS(n, j)
                   GOVCON(n) = GOVCON(n) + GS(n, j)
                   I(n) = I(n) + INVS(n, j)

                   CAPUT(n, j) = caputtar

               Next j
               ' The exogenous replacement runs before SI(n) is saved, so SI keeps the replaced
               ' investment value.
               If ifsexomodelid > 0 Then
                   ReplaceVarWithExogenousForecastxReg("I", "", "", (FirstYear + IY - 1), n, context, False, 0.0F, -5)
               End If

               SI(n) = I(n)

               CapacityUtil(n)

               '26780
               If cexovals(n) > -100 Then C(n) = cexovals(n)

               ' This comes after the cexovals override, so when both apply the exogenous forecast
               ' wins.
               If ifsexomodelid > 0 Then
                   ReplaceVarWithExogenousForecastxReg("C", "", "", (FirstYear + IY - 1), n, context, False, 0.0F, -5)
               End If

               sc(n) = C(n) 'for Sience and Technology model

               ' The field name is built as "Ints" followed by the two indices, so only indices 1
               ' to 6 match a Case; any other combination leaves the entry at zero. Example: iSec
               ' 2, j 5 gives "Ints25".
               For iSec = 1 To NSec
                   For j = 1 To NSec

                       'Revert back to static coding until EF code can be examined.

                       Dim IntsStr As String = "Ints" & iSec.ToString.TrimStart & j.ToString.TrimStart

                       Select Case IntsStr
                           Case "Ints11"
                               AMatCountry(n, iSec, j) = s.Ints11
                           Case "Ints12"
                               AMatCountry(n, iSec, j) = s.Ints12
                           Case "Ints13"
                               AMatCountry(n, iSec, j) = s.Ints13
                           Case "Ints14"
                               AMatCountry(n, iSec, j) = s.Ints14
                           Case "Ints15"
                               AMatCountry(n, iSec, j) = s.Ints15
                           Case "Ints16"
                               AMatCountry(n, iSec, j) = s.Ints16
                           Case "Ints21"
                               AMatCountry(n, iSec, j) = s.Ints21
                           Case "Ints22"
                               AMatCountry(n, iSec, j) = s.Ints22
                           Case "Ints23"
                               AMatCountry(n, iSec, j) = s.Ints23
                           Case "Ints24"
                               AMatCountry(n, iSec, j) = s.Ints24
                           Case "Ints25"
                               AMatCountry(n, iSec, j) = s.Ints25
                           Case "Ints26"
                               AMatCountry(n, iSec, j) = s.Ints26
                           Case "Ints31"
                               AMatCountry(n, iSec, j) = s.Ints31
                           Case "Ints32"
                               AMatCountry(n, iSec, j) = s.Ints32
                           Case "Ints33"
                               AMatCountry(n, iSec, j) = s.Ints33
                           Case "Ints34"
                               AMatCountry(n, iSec, j) = s.Ints34
                           Case "Ints35"
                               AMatCountry(n, iSec, j) = s.Ints35
                           Case "Ints36"
                               AMatCountry(n, iSec, j) = s.Ints36
                           Case "Ints41"
                               AMatCountry(n, iSec, j) = s.Ints41
                           Case "Ints42"
                               AMatCountry(n, iSec, j) = s.Ints42
                           Case "Ints43"
                               AMatCountry(n, iSec, j) = s.Ints43
                           Case "Ints44"
                               AMatCountry(n, iSec, j) = s.Ints44
                           Case "Ints45"
                               AMatCountry(n, iSec, j) = s.Ints45
                           Case "Ints46"
                               AMatCountry(n, iSec, j) = s.Ints46
                           Case "Ints51"
                               AMatCountry(n, iSec, j) = s.Ints51
                           Case "Ints52"
                               AMatCountry(n, iSec, j) = s.Ints52
                           Case "Ints53"
                               AMatCountry(n, iSec, j) = s.Ints53
                           Case "Ints54"
                               AMatCountry(n, iSec, j) = s.Ints54
                           Case "Ints55"
                               AMatCountry(n, iSec, j) = s.Ints55
                           Case "Ints56"
                               AMatCountry(n, iSec, j) = s.Ints56
                           Case "Ints61"
                               AMatCountry(n, iSec, j) = s.Ints61
                           Case "Ints62"
                               AMatCountry(n, iSec, j) = s.Ints62
                           Case "Ints63"
                               AMatCountry(n, iSec, j) = s.Ints63
                           Case "Ints64"
                               AMatCountry(n, iSec, j) = s.Ints64
                           Case "Ints65"
                               AMatCountry(n, iSec, j) = s.Ints65
                           Case "Ints66"
                               AMatCountry(n, iSec, j) = s.Ints66
                       End Select
                   Next j
               Next iSec

               ' Floors keep the later ratios, such as TotalConR, from dividing by or working with
               ' zero totals.
               C(n) = AMAX(0.001, C(n))
               I(n) = AMAX(0.001, I(n))
               IGCF(n) = I(n)
               GOVCON(n) = AMAX(0.001, GOVCON(n))

               'We assume here that PFD is final consumption of domestically produced and imported commodities and services

               For j = 1 To NSec
                   ' This first GDP is the sum of PFD. It feeds WGDP, GDPPOT, GDPPC, PPPCONV and
                   ' GDPP before GDP is replaced below by the value-added sum.
                   GDP(n) = GDP(n) + PFD(n, j)
               Next j

               '68200 'GDP(n) calc. using the sum of all the PFD(n, j) (simultaneous eq. solution for the base year)
               If GDP(n) < 0.01 Then GDP(n) = 0.01
               ' WGDP therefore totals the PFD-based GDP of each region, not the value-added GDP.
               WGDP = WGDP + GDP(n)


               GDPPOT(n) = GDP(n)

               ' PPPCONV is the ratio of per-capita GDP at PPP to per-capita GDP; for example, 30
               ' over 10 gives 3, which then scales GDPP and SGDPPOTPCDALF.
               GDPPC(n) = GDP(n) / POP(n)
               GDPPCI(n) = GDPPC(n)
               GDPPCIP(n) = GDPPCP(n)
               iGDPPCP(n) = GDPPCP(n)

               '68380
               PPPCONV(n) = GDPPCP(n) / GDPPC(n)
               SPPPCONV(n) = PPPCONV(n)

               ' TechLeadRegion is set only when a bucket name matches, so it keeps its prior
               ' value if neither name is present.
               If df Then
                   If context.Getdimension(DimensionType.Region).buckets(n) = "United States of America" Then
                       TechLeadRegion = n
                   End If
               Else
                   If context.Getdimension(DimensionType.Region).buckets(n) = "US-California" Then
                       TechLeadRegion = n
                   End If
               End If
               GDPP(n) = GDP(n) * PPPCONV(n)


               SGDPPOTPCDALF(n) = GDP(n) * PPPCONV(n)


               '68430

               If context.HistoricMode Then
                   ' Historic mode reads the 1980 table and sets gdprext to -100; otherwise the
                   ' 2000 power-function table is used.
                   sFunc = "GDP/Capita Versus GDP/Capita at Purchasing Power Parity (1980)"

                   gdprext(n) = -100

                   'historicmode
                   XYTABL(sFunc, GDPPC(n), gdpFuncVal, context)

                   ' Above this per-capita level the table result is replaced by GDPPC itself, so
                   ' FunctionRatioPPP becomes GDPPCP / GDPPC.
                   If GDPPC(n) > 14.29 Then gdpFuncVal = GDPPC(n)
               Else
                   sFunc = "GDP/Capita Versus GDP/Capita at Purchasing Power Parity (2000) Power Function"
                   XYTABL(sFunc, GDPPC(n), gdpFuncVal, context)

                   If GDPPC(n) > 30.617 Then gdpFuncVal = GDPPC(n)
               End If

               ' The 0.01 floor guards the division when the table returns zero or a negative
               ' value.
               FunctionRatioPPP(n) = GDPPCP(n) / AMAX(gdpFuncVal, 0.01)

               ' Ratio of this region's GDPPCP to GDPPCP2005; the two constants below are set only
               ' for the matching named region.
               RatioGDP2011to2005GDP(n) = GDPPCP(n) / GDPPCP2005(n)


               If df Then
                   If (context.Getdimension(DimensionType.Region).buckets(n) = "United States of America") Then
                       RatioGDP2011to2005GDPUSA1 = 1.16
                   End If
                   If (context.Getdimension(DimensionType.Region).buckets(n) = "United States of America") Then
                       RatioGDP2011to2005GDPUSA07 = 1.1571429
                   End If
               Else
                   If (context.Getdimension(DimensionType.Region).buckets(n) = "US-California") Then
                       RatioGDP2011to2005GDPUSA1 = 1.16
                   End If
                   If (context.Getdimension(DimensionType.Region).buckets(n) = "US-California") Then
                       RatioGDP2011to2005GDPUSA07 = 1.1571429
                   End If
               End If
               '69010 '.................For each i-sector, load the base year transactions into the ZS(n, j) output vector.
               'Sum the output vectors to derive the GDPO(n) figures.
               Dim r As Single

               ' r accumulates the region's value added across sectors and becomes the new GDP(n)
               ' after the sector loop.
               r = 0
               iINTSAg(n) = 0
               For j = 1 To NSec

                   ' Output is floored at 0.0001 before the flows are computed from it.
                   ZS(n, j) = AMAX(0.0001, ZS(n, j))
                   VADD(n, j) = ZS(n, j)

                   ' For each column j, VADD(n, j) ends up as ZS(n, j) × (1 - sum over rows of
                   ' AMat(n, row, j)). Example: ZS 100 with a column coefficient sum of 0.6 gives
                   ' VADD 40.
                   For row = 1 To NSec

                       '69020 'Load the matrix of intermediate coefficients into the INTS(NR, i, j) variables, not adjusting for absent matrices.
                       '69030 'For each i-sector and j-commodity, use the INTS(NR, i, j) matrix of coefficients


                       AMat(n, row, j) = EIOMat(n, row, j, context)
                       ' ints is reused as a per-region scratch matrix, so gSAM keeps this
                       ' region's copy for year IY.
                       ints(row, j) = ZS(n, j) * AMat(n, row, j)
                       gSAM(IY, n, row, j) = ints(row, j)
                       'INTS(j, j) in I-O matrix form = VADD(j) in indicated input-output transaction form
                       VADD(n, j) = VADD(n, j) - ints(row, j)
                       '                                                                    GDP (I) is gross value added, not gross product or gross domestic product(GDP)

                       If row = 1 Then iINTSAg(n) = iINTSAg(n) + ints(row, j)
                   Next row
                   ' sVADD, SmVadd and SSVADD all start from the computed VADD, before the floor
                   ' below is applied.
                   sVADD(n, j) = VADD(n, j)
                   SmVadd(n, j) = VADD(n, j)
                   SSVADD(n, j) = VADD(n, j)
                   '69060 'Load Pre-conditions

                   'Pre Sets at the start of each model loop
                   sLAPOPR(n) = LAPOPR(n)

                   ' r is added to before the nonpositive check, so GDP(n) includes the unfloored
                   ' value even when VADD(n, j) is reset below.
                   r = r + VADD(n, j)

                   ' A nonpositive value added means the column coefficients sum to 1 or more. The
                   ' message appears only in development mode with bShowMsg set, but the 0.0001
                   ' floor is always applied.
                   If VADD(n, j) <= 0 Then

                       Dim msg As String

                       If context.DevelopmentMode Then
                           msg = "The Economic data load for " & context.Getdimension(DimensionType.Region).buckets(n) & " is very faulty.  VADD(" & n.ToString & "," & j.ToString _
                                 & ")=" & VADD(n, j).ToString
                           msg = msg & "  Model performance may be poor."

                           If bShowMsg Then Debug.Print(msg)
                       End If

                       VADD(n, j) = 0.0001
                   End If

                   VADDRPA(n, j) = VADD(n, j)
               Next j
               ' From here on GDP(n) is the value-added sum; the PFD-based figure survives only in
               ' WGDP and the values derived above.
               GDP(n) = r


               'Added to handle exo change in GDPPCP.
               If ifsexomodelid > 0 Then
                   ' Passes bGDPPCPExogenous, which is tested on the next line to decide whether
                   ' the smoothed value-added copies are reset.
                   ReplaceVarWithExogenousForecastxReg("GDPPCP", "", "", (FirstYear + IY - 1), n, context, bGDPPCPExogenous, 0.0F, -5)

                   If bGDPPCPExogenous = True Then  'turn off change in intermediate inputs
                       For j = 1 To NSec
                           sVADD(n, j) = VADD(n, j)
                           SmVadd(n, j) = VADD(n, j)
                       Next
                   End If
               End If

               ''82420
               GDPRPA(n) = GDP(n)

               ' GDPRPA and GDPPOTRPA start from the value-added GDP.
               GDPPOTRPA(n) = GDP(n)

               ' The sector-1 sum of the four demand components divided by FDEM alone; with
               ' nonnegative components the ratio is at least 1.
               iAgINTSFlows(n) = (FDEM(n, 1) + FEDDEM(n, 1) + FMDEM(n, 1) + INDEM(n, 1)) / FDEM(n, 1)
               AgINTSFlows(n) = iAgINTSFlows(n)

               '78080   'SST is the base level of total domestic market supply, including both regular and excess inventories.
               '78090   'The conversion factor (DSTL) is used to derive SST from ST.  At some point it would be expected that
               '78100   'that the DSTL factor more or less converges to unity.
               For j = 1 To NSec

                   ' Base supply is output plus imports. Example: ZS 80, MS 20 and dstl 0.95 give
                   ' StBase 100 and ST 95.
                   ims(n, j) = MS(n, j)
                   '10915 Domestic Supply Base of Output Market (Supply) Vector for Domestically Produced and Imported Comodities and Services
                   '10930  SB(NR, i)= ZS(NR,i) + M(NR, i)
                   '10950   'SB is the base state of the overall local economy SUPPLY
                   StBase(n, j) = ZS(n, j) + ims(n, j)
                   MovAvgMS(n, j) = ims(n, j)
                   SMS(n, j) = MS(n, j)
                   '    ST(n, j) in the base year should equal stbase(n, j) + excessst(n, j)
                   ST(n, j) = StBase(n, j) * dstl
                   '78120  'or unity in the limit, once the ST holders have been brought into line with the TECHAR holders in
                   '78130  'REAL.FOR.
               Next j
               ' Both supply ratios start at the bounded dstl.
               StRatio(n) = dstl
               SStRatio(n) = dstl
               'Base economic level wage indices to unity for all countries
               'moved up from ECO5.
               LABWAGEIND(n) = 1
               ' Wage indices begin at 1 and the wage impact at 0, so the labor loop starts from a
               ' neutral wage state.
               sLABWAGEIND(n) = 1
               slabwageimpact(n) = 0
               labwageimpactmul(n) = 1
               LABUNEMPRi(n) = LABUNEMPR(n)
               LabUnEmpRateTarget(n) = labunemprtrgtval(n)
               ' With no target given, the target is the initial rate capped at 10; for example,
               ' 14 becomes 10 and 6 stays 6.
               If LabUnEmpRateTarget(n) = 0 Then LabUnEmpRateTarget(n) = Amin(LABUNEMPRi(n), 10)
               sLabUnEmplDeviation(n) = 0
               mullw(n) = 1
               MullSmooth(n) = 0

               ' LABUNEMPR is a percentage, while UNEMPR is a fraction; 8 becomes 0.08.
               UNEMPR(n) = LABUNEMPR(n) / 100
               LaPopRI(n) = LAPOPR(n)
               ' Worked example: POPWORKING 100 and POPGT65 20 give (75 + 3) / 120 = 0.65.
               LaborAgeScaleFacI(n) = (POPWORKING(n) * (3 / 4) + POPGT65(n) * (3 / 20)) / (POPWORKING(n) + POPGT65(n))  'based on simple check of Hist and 3PC which show over PC years.

               femshrlabi(n) = FEMSHRLAB(n)
               SFemShrLab(n) = FEMSHRLAB(n)
               For k = 1 To NGender
                   LabParRI(n, k) = LABPARR(n, k)
                   sLABPARR(n, k) = LABPARR(n, k)
               Next k

               ' Target is the lower of participation slot 1 minus 5 and slot 2 plus 30, floored
               ' at 0.05. Example: 70 and 40 give min(65, 70) = 65.
               FemParTar(n) = AMAX(5 / 100, Amin(LabParRI(n, 1) - 5, LabParRI(n, 2) + 30))


               sFunc = "GDP2011PCPPP(2011)/ 1000 Versus Skilled share Lab (2011) 2015 Base Year Log"


               ' The skilled share comes from a table keyed on GDPPCP, and PerSkilledI keeps it
               ' floored at 0.01.
               XYTABL(sFunc, GDPPCP(n), skilledShareVal, context)
               PerSkilledI(n) = AMAX(0.01, skilledShareVal)
               PerSkilledAdj(n) = 1

               Dim skilledLab As Single = LAB(n) * skilledShareVal / 100

               ' Ratio of labor-supply slot 2 to slot 3.
               LABSUPSkilledRI(n) = LABSUP(n, 2) / LABSUP(n, 3)
               labsupi(n) = LABSUP(n, 1)
               labsups(n) = labsupi(n)
2658:


               Dim SumTemp As Single = 0
               sGDPPC(n) = GDPPC(n)
               For j = 1 To NSec

                   ' Coefficients for skill groups 1 and 2 come from LaborF; slot NSkill stores
                   ' their sum.
                   LABCOEFFS(n, j, 1) = LaborF(n, 1, j, context)
                   LABCOEFFS(n, j, 2) = LaborF(n, 2, j, context)
                   LABCOEFFS(n, j, NSkill) = LABCOEFFS(n, j, 1) + LABCOEFFS(n, j, 2) 'can do this because these are % numbers

                   Dim tempValue As Single = 1000.0F * VADD(n, j) * (LABCOEFFS(n, j, 1) + LABCOEFFS(n, j, 2)) 'units are thousands
                   SumTemp += tempValue
               Next

               For j = 1 To NSec
                   For k = 1 To 2

                       ' Ratio of observed employment to coefficient-implied employment, in
                       ' thousands of people. Example: VADD 50 and coefficient 0.2 imply 10000;
                       ' LABEMPS 8000 gives 0.8. LABDEMS then takes the observed figure itself.
                       LabDemsAdjFac(n, j, k) = LABEMPS(n, j, k) / AMAX(0.001, 1000.0F * VADD(n, j) * LABCOEFFS(n, j, k)) 'units are 1000 people
                       LABDEMS(n, j, k) = LABEMPS(n, j, k)

                       LABDEMSI(n, j, k) = LABDEMS(n, j, k)
                   Next
                   LABS(n, j) = LABDEMS(n, j, 1) + LABDEMS(n, j, 2) '2011 IFs table numbers

                   ' Share of employed labor in this sector. Example: LAB 1000 at 10% unemployment
                   ' leaves 900 employed, and LABS 300 gives about 0.333.
                   labsf(n, j) = LABS(n, j) / (LAB(n) * (1.0F - UNEMPR(n)))  'We find that the actual value is sometimes smaller than the estimated value
                   sLABCOEFFS(n, j, 1) = LABCOEFFS(n, j, 1)
                   sLABCOEFFS(n, j, 2) = LABCOEFFS(n, j, 2)
                   LABDEMS(n, j, NSkill) = LABDEMS(n, j, 1) + LABDEMS(n, j, 2)


                   sLABS(n, j) = LABS(n, j)

               Next

               ' SumTemp is rebuilt as total labor demand over sectors, the denominator of the
               ' sector-1 labor share below.
               SumTemp = 0.0F
               For j = 1 To NSec
                   SumTemp += LABDEMS(n, j, NSkill)
               Next
               ' Rural share is the non-urban part of population; for example, POP 50 with
               ' POPURBAN 30 gives 0.4.
               sShr_Rural(n) = (POP(n) - POPURBAN(n)) / POP(n)
               sShr_Agri(n) = (LABDEMS(n, 1, 1) + LABDEMS(n, 1, 2)) / SumTemp
               iShr_Rural(n) = sShr_Rural(n)
               iShr_Agri(n) = sShr_Agri(n)
               schng_Agri(n) = 0
               Schng_Rural(n) = 0

               ' Government spending other than consumption, floored at 0.001; scaled by GDP it
               ' becomes iLabInfTransTerm.
               Dim EdAdminAdj As Single = AMAX(0.001, GOVEXP(n) - GOVCON(n))

               'A unit increase (change) in education administration reduces the average years of education in each labor force group (825 + C5853)*C5859


               iLabInfEducTerm(n) = EDYRSAG15(n, 3)

               iLabInfTransTerm(n) = 100.0F * EdAdminAdj / GDP(n)

               iLabInfBusRegTerm(n) = GOVBUSREGIND(n)


               ' Flooring at 1.001 keeps the logarithm positive; a firm tax rate of 20 gives ln
               ' 20, about 3.0.
               iLabInfFirmTaxTerm(n) = Math.Log(AMAX(1.001, FIRMTAXR(n)))

               ' All three informal-share holders start from the observed LABINFORMSHR.
               sLabInformShrReg(n) = LABINFORMSHR(n)
               iLABINFORMSHR(n) = LABINFORMSHR(n)
               sLabInformShr(n) = LABINFORMSHR(n)

               informallabgdpratRI(n) = GDPINFORMSHR(n) / LABINFORMSHR(n)
               informallabgdpshadowratRI(n) = GDPSHADOWSHR(n) / LABINFORMSHR(n)
               ' Shifts are computed only when the GDP share is below the labor share. Each one is
               ' the observed GDP share minus a linear fit kept within [1, 85]; for example,
               ' observed 30 and fit 25 give 5. Otherwise the freshly allocated shift stays 0.
               If informallabgdpshadowratRI(n) < 1 Then
                   gdpinformalcalc = gdpshadowcoeffintercept + gdpshadowcoefflabinf * LABINFORMSHR(n) + gdpshadowcoeffcorrupt * GOVCORRUPT(n) + gdpshadowcoeffrand * RANDDEXP(n)
                   GDPShadowShrShift(n) = GDPSHADOWSHR(n) - Amin(85, AMAX(1, gdpinformalcalc))
               End If
               If informallabgdpratRI(n) < 1 Then
                   gdpinformalcalc = gdpinformcoeffintercept + gdpinformcoefflabinf * LABINFORMSHR(n) + gdpinformcoeffcorrupt * GOVCORRUPT(n) + gdpinformcoeffrand * RANDDEXP(n)
                   GDPInformShrShift(n) = GDPINFORMSHR(n) - Amin(85, AMAX(1, gdpinformalcalc))
               End If
               ' Slot 2 over slot 3 of each informal-labor percentage.
               LABINFORMPCNTINFFemShare(n) = LABINFORMPCNTINF(n, 2) / LABINFORMPCNTINF(n, 3)
2949:
               LABINFORMPCNTNONINFFemShare(n) = LABINFORMPCNTNONINF(n, 2) / LABINFORMPCNTNONINF(n, 3)
2950:
               ' The total shift is the observed slot-3 value minus a linear fit in LABINFORMSHR.
               Dim infinformalratio As Single = infinformcoeffintercept + infinformcoefflabinf * LABINFORMSHR(n)
               LABINFORMPCNTINFTotShift(n) = LABINFORMPCNTINF(n, 3) - infinformalratio
2951:
               'Base economic level capital costs.......................................

               'Sets the growth adjustment for the choice of CD alpha based upon what is happening with capital growth and the cd alpha.
               'folded in for speed
               sFunc = "GDP/Capita (PPP) Versus Cobb-Douglas Alpha (GTAP 5)"

               ' The table is given in percent; dividing by 100 and bounding gives a CD alpha in
               ' [0.2, 1]. Example: 35 becomes 0.35, and 15 is raised to 0.2.
               XYTABL(sFunc, GDPPCP(n), CDALF(n), context)


               CDALF(n) = AMAX(0.2, Amin(CDALF(n) / 100, 1))
               CDALFi(n) = CDALF(n)
           Next n
       End Using

       ' SWGDP keeps the PFD-based world total.
       SWGDP = WGDP

       ' Total exports and imports are the sums over sectors of XS and MS.
       For n = 1 To NR

           X(n) = 0
           M(n) = 0
           For j = 1 To NSec
               X(n) = X(n) + XS(n, j)
               M(n) = M(n) + MS(n, j)
           Next
       Next

       ' Aid and remittance setup runs after the region loop and before the benchmark loop that
       ' reads XWORKREMIT.
       ForAid(NR)

       RemittancesFirstYear(NR, context)

       ' World benchmarks: remittances in absolute value per unit of WGDP, and population-weighted
       ' INFRATELE per WPOP divided by 100.
       Dim sumwork As Single = 0
       Dim sumPopInfraTele As Single = 0

       For n = 1 To NR
           sumwork += Math.Abs(XWORKREMIT(n))
           sumPopInfraTele += INFRATELE(n) * POP(n)

       Next
       WorkBenchI = sumwork / WGDP
       InfraTeleBenchI = sumPopInfraTele / WPOP / 100

       For n = 1 To NR
           ' w2 is the region's remittance-to-GDP ratio relative to the world benchmark, capped at
           ' 2.
           Dim w2 As Single = (Math.Abs(XWORKREMIT(n)) / GDP(n)) / WorkBenchI
           w2 = Amin(2.0F, w2)

           ' A region at both benchmarks scores (100 + 100) / 2 = 100, since INFRATELE over a
           ' benchmark already divided by 100 gives 100 and w2 of 1 times 100 gives 100.
           PERSCON(n) = (INFRATELE(n) / InfraTeleBenchI + w2 * 100) / 2.0F
           ' The 0.001 floor on POP guards the division.
           INFRANET(n) = NUMNWP(n) / AMAX(0.001, POP(n)) * 100
       Next

       ScaleMe(PERSCON)
       Dim GDPRTemp(NR) As Single

       ' GDPRTemp is read later by the GDPR selection; LoadInitialGDPR runs before that pass.
       LoadInitialGDPR(GDPRTemp)

       Dim sub_tmp(1, NR) As Single

       ' Capital pass: it needs CDALF, VADD, LABS and IGCF from the region loop.
       For n = 1 To NR '18000
           Dim a As Single = 0.0F
           Dim b As Single = 0.0F


           ' a is CDALF times total value added, and b is value added weighted by salpha.
           For j = 1 To NSec  '18040
               a += CDALF(n) * VADD(n, j)
               b += salpha(j) * VADD(n, j)
           Next j
           For j = 1 To NSec 'to calculate the sector CD alpha
               ' Rescaling makes the value-added-weighted average of alphas equal CDALF before
               ' clamping. Example: two sectors of VADD 50 each with salpha 0.3 and 0.5 and CDALF
               ' 0.4 give a = 40, b = 40, and alphas 0.3 and 0.5.
               alphas(n, j) = a / b * salpha(j)
               alphas(n, j) = AMAX(0, (Amin(alphas(n, j), 1)))
               salphas(n, j) = alphas(n, j) / CDALF(n)
           Next j
           'Change for Ethiopian Drought.
           sub_tmp(1, n) = dfBaseigdpr(getDataFrameIdxFromDims(FirstYear, FirstYear, n, NR, 0, 1, 0, 1)).Value
           ' When igdpr still equals the base-data first-year value, the rate is capped at 0.2 but
           ' raised to population growth plus minpcgr. Example: igdpr 0.01, POPR 2.5 and minpcgr
           ' 0.005 give max(0.01, 0.03) = 0.03. Otherwise only the 0.2 cap and the 0.001 floor
           ' apply.
           If igdpr(n) = sub_tmp(1, n) Then
               igdprcor(n) = AMAX(0.001, AMAX(Amin(igdpr(n), 0.2), POPR(n) / 100 + minpcgr(n)))
           Else
               igdprcor(n) = AMAX(0.001, Amin(igdpr(n), 0.2))
           End If
           sIGDPRCor(n) = igdprcor(n)

           VaddShrAgGDPI(n) = VADD(n, 1) / GDP(n)
           ' Separate agriculture growth is used only when agon exceeds 0.9. Low-income regions,
           ' with GDPPC below 5, take the larger of half the corrected rate and twice TGRYL.
           If agon > 0.9 Then
               If GDPPC(n) < 5 Then
                   sectorgr(n, 1) = AMAX(0.5 * igdprcor(n), TGRYL(n) * 2)
               Else
                   sectorgr(n, 1) = TGRYL(n)
               End If
               Dim b1 As Single = VADD(n, 1) * sectorgr(n, 1)
               Dim b2 As Single = 0.0F

               For j = 2 To NSec
                   b2 += VADD(n, j)
               Next j
               ' Non-agricultural growth is chosen so the sector growths add up to the corrected
               ' GDP growth. Example: GDP 100, igdprcor 0.04, ag VADD 20 at 0.02 gives b1 0.4 and
               ' b2 80, so (4 - 0.4) / 80 = 0.045.
               SectorGrAgAdj(n) = (GDP(n) * igdprcor(n) - b1) / b2
               For j = 2 To NSec
                   sectorgr(n, j) = SectorGrAgAdj(n)
                   sectorgr(n, j) = AMAX(sectorgr(n, j), POPR(n) / 100 + minpcgr(n))
               Next j
               ' SectorGrAgAdj is then stored as the difference from igdprcor; 0.045 - 0.04 =
               ' 0.005 in the example.
               SectorGrAgAdj(n) = SectorGrAgAdj(n) - igdprcor(n)
           Else
               For j = 1 To NSec
                   sectorgr(n, j) = igdprcor(n)
                   sectorgr(n, j) = AMAX(sectorgr(n, j), POPR(n) / 100 + minpcgr(n))
               Next j
           End If
           ' For the region labelled China in GRPS, every sector's growth is capped at 0.085 when
           ' FirstYear is after 2016.
           If GRPS(1, n) = "China" And FirstYear > 2016 Then
               For j = 1 To NSec
                   sectorgr(n, j) = Amin(0.085, sectorgr(n, j))
               Next j
           End If


           Dim InvestmentRatiosave As Single

           XYTABL("Investment Ratio Versus Capital Growth Rate", IGCF(n) / GDP(n), InvestmentRatiosave,
                  context) 'Tabuluar function call #2

           ' The table result is in percent and is halved; a table value of 6 gives 0.03.
           InvestmentRatiosave = InvestmentRatiosave / 100 / 2.0!

           Dim LabAllocDrivenLabrchcoe As Single = POPR(n) / 100 + femshrlabi(n) / 100 * femshrgr / 100

           For j = 1 To NSec
               ' lks is floored at 5 here, so reqk is at most 0.2; lks 20 gives 0.05.
               Dim reqk As Single = 1 / AMAX(5, lks(j))
               ' When the sum would be 0.005 or less, kgrocomps is set so that kgrocomps + reqk is
               ' exactly 0.005, which keeps the KS divisor positive.
               If InvestmentRatiosave + reqk <= 0.005 Then
                   kgrocomps(j) = -reqk + 0.005
               Else
                   kgrocomps(j) = InvestmentRatiosave
               End If
               ' IDS splits IGCF in proportion to salpha × VADD over b, so before the floor the
               ' sector values add up to IGCF and IDK adds up to 1.
               IDS(n, j) = AMAX(0.0001, IGCF(n) * VADD(n, j) * salpha(j) / b)
               ' Example: IDS 3 with kgrocomps 0.03 and reqk 0.05 gives KS 3 / 0.08 = 37.5.
               KS(n, j) = IDS(n, j) / (kgrocomps(j) + reqk)
               ' Labor and capital shares of value added give wages per unit of LABS and capital
               ' cost per unit of KS; the floors guard against zero LABS or KS.
               WAGES(n, j) = VADD(n, j) * (1 - alphas(n, j)) / AMAX(0.01, LABS(n, j))
               CAPCOS(n, j) = VADD(n, j) * alphas(n, j) / AMAX(0.001, KS(n, j))
               ' The Cobb-Douglas scale reproduces this value added from capital and labour; tef is
               ' 1 in the first year.
               cda(n, j) = VADD(n, j) / (tef(n, j) * KS(n, j) ^ alphas(n, j) * LABS(n, j) ^ (1 - alphas(n, j)))
               IDK(n, j) = IDS(n, j) / IGCF(n)

               sidk(n, j) = IDK(n, j)

           Next j

       Next n

       ' Pass over levels, trade ratios and prices: it seeds the smoothed GDP and labor holders
       ' from base values.
       For n = 1 To NR
           GDPI(n) = GDP(n)
           SGDP(n) = GDP(n)

           'NOTE: LAB is lagged I22.

           SLab(n) = LAB(n)
           SmoothLabR(n) = POPR(n) / 100
           ssGDP(n) = GDP(n)

           sgdprpa(n) = GDP(n)


           ' Initial GDPR is taken from GDPRTemp only when it is nonzero and between -10 and 20;
           ' 25, for example, falls back to igdpr.
           If gdprtemp(n) <> 0 AndAlso gdprtemp(n) < 20 AndAlso gdprtemp(n) > -10.0 Then
               GDPR(n) = gdprtemp(n)
           Else
               GDPR(n) = igdpr(n)
           End If
           SmoothGDPR(n) = igdprcor(n)
           SmoothGDPRPAR(n) = igdprcor(n)
           shom(n) = 0

           'The line below is not changed in LoadGini
           TotalConR(n) = (C(n) + GOVCON(n)) / AMAX(0.001, GDP(n))

           EntrepotEconomy(n) = 0

           ' Trade intensity as a percent of GDP summed over sectors; above 200 the region is
           ' handled as entrepot below.
           For j = 1 To NSec
               '                           this is a world data set entrepot economies have trade levels high relative to GDP
               '                           according to definitions.  Munipulate this sector. (NR,4) by sector (NR,j) where
               '                           j is greater than or equal to 4.
               EntrepotEconomy(n) = EntrepotEconomy(n) + (XS(n, j) + MS(n, j)) / GDP(n) * 100
           Next

           Dim pr As Single = 0
           Dim rr As Single = 0
           For j = 1 To NSec
               'remember that Pr is the price level ratio of region n sector j to the reference commodity, sector j=1
               'Pr is adjusted for price level in  input lagged one year to capture prior year supply.
               'Pr is now excess demand price and is lagged one year in the input arrays.
               xkav(n, j) = XS(n, j) / ZS(n, j)
               ' For entrepot regions, sectors 4 and up use exports over total trade instead of
               ' exports over output. Example: XS 300 and MS 250 give 0.545.
               If EntrepotEconomy(n) > 200 And j >= 4 Then
                   xkav(n, j) = XS(n, j) / (XS(n, j) + MS(n, j))
                   SXS(n, j) = XS(n, j)
               End If

               IXS(n, j) = XS(n, j)
               szs(n, j) = ZS(n, j)


               sszs(n, j) = ZS(n, j)
               ' ss is base domestic demand plus output; it is the import-ratio denominator and
               ' also the demand base kept in IDBase and smoothdbase.
               Dim ss As Single = CS(n, j) + GS(n, j) + INVS(n, j) + ZS(n, j)
               mkav(n, j) = MS(n, j) / AMAX(ss, 0.0001)

               If j >= 4 Then
                   pr = pr + VADD(n, j)
                   rr = rr + MS(n, j)
               End If

               ims(n, j) = MS(n, j)

               IDBase(n, j) = ss ' D(n,j)

               smoothdbase(n, j) = ss '2596

               sxkav(n, j) = AMAX(0.0001, xkav(n, j))
               smkav(n, j) = AMAX(0.0001, mkav(n, j))

               ' Export bounds are 1.1 times the base ratio and import bounds 1.3 times, each at
               ' least 0.5.
               XKAVMAX(n, j) = AMAX(0.5, xkav(n, j) * 1.1)
               MKAVMax(n, j) = AMAX(0.5, mkav(n, j) * 1.3)

               ' GDP-based bounds use 1.3 times trade over GDP, also floored at 0.5.
               XKAVMAXGDP(n, j) = AMAX(0.5, XS(n, j) / AMAX(0.0001, GDP(n)) * 1.3)
               MKAVMAXGDP(n, j) = AMAX(0.5, MS(n, j) / AMAX(0.0001, GDP(n)) * 1.3)

               xprclag(n, j) = 0
               mprclag(n, j) = 0

               MARKUP(n, j) = IMARK
               SMARKU(n, j) = MARKUP(n, j)

               ' Every sector price starts at 1, which the cost sum below relies on.
               PRI(n, j) = 1
               spri(n, j) = 1
           Next j

           SSPREN(n) = 1
           ' Imports per unit of value added, counting only sectors 4 and up.
           ImportRI(n) = rr / pr
           SImportr(n) = ImportRI(n)
           'Entrepot hubs receive special treatment as they act as recipients on the import side 

           INTRI(n) = INTR(n)
           SIntr(n) = INTR(n)

           ' Base sector supply is copied into the three supply holders.
           For j = 1 To NSec

               '64000   'Base sector level of market supply
               SST(n, j) = ST(n, j)
               SSTS(n, j) = ST(n, j)
               sstphys(n, j) = ST(n, j)
               COSTI(n, j) = 0
               For iSec = 1 To NSec
                   ' COSTI(n, j) is the sum over input sectors of AMat × PRI; with every PRI at 1
                   ' it equals the column sum of AMat, for example 0.6.
                   COSTI(n, j) = COSTI(n, j) + AMat(n, iSec, j) * PRI(n, iSec)

               Next iSec
               Cost(n, j) = COSTI(n, j)

           Next

           ' Arms trade as shares of the value-added GDP.
           iXARMSTOGDP(n) = XARMS(n) / GDP(n)
           iMARMSTOGDP(n) = MARMS(n) / GDP(n)
       Next n

       ' World prices start at 1 for every sector.
       For j = 1 To NSec
           WP(j) = 1
           SWP(j) = 1
       Next j
       ' Runs the all-years economy step with the base-year state built above.
       ifsECOAllYears(context, 0)

   End Sub

#End Region
End Module
