Imports IFs.Data
Imports IFs.Data.Models
Imports System.Runtime.CompilerServices

Imports Microsoft.Data.Sqlite 'sqlite

Partial Public Module Education

	Partial Class EDUAggregator
		Inherits Commons.DefaultSumAggregator


		''' <summary>
		''' Turns one named country series into one value per region. Each country's value is
		''' weighted by its CPOP entry. A region with no country in the series gets no key in the
		''' result at all, not a Nothing entry.
		''' </summary>
		Public Overrides Function Regionalize(seriesName As String, cntx As IRebuildFacade) As IEnumerable(Of KeyValuePair(Of Integer, Single?))

			' Runs before any series field is read, so everything below sees whatever PreProcess
			' has done for this cntx.
			PreProcess(cntx)

			' Keyed by the same state keys as cntx.Regionalization and CPOP. Both joins below
			' match on that key, so a key spelled differently in any of the three is dropped
			' without notice.
			Dim series As IDictionary(Of String, Single?)
			' Cases that never set this keep False and take the second return branch, the one
			' without a check on the total weight.
			Dim isWeighted = False
			' Declared without an initial value, so it holds the Single default 0 in every case
			' that never assigns it. That includes EDTERGRSCIEN, EDPRIPTR, the four length and
			' start-age series, the EXT series, every POPED and per-grade case, and Case Else.
			Dim jow As Single
			' Also 0 until a case assigns it. Each case that sets isWeighted to True also sets jow
			' and jox, and the _Male, _Female and _Total cases of one indicator always share the
			' same pair. A change to one member of a triple has to be copied to the other two to
			' keep them aligned.
			Dim jox As Single

			' Each case picks the source series and which return branch is used. The suffixes
			' _Male, _Female and _Total point to three separate fields, so a new indicator needs
			' all three cases added.
			Select Case seriesName

				' All the cases from here to EDTERPER_Total return the population-weighted mean
				' with the zero-weight check.
				Case "EDBASENRG_Male"
					' The field is used directly as the source dictionary. Its keys decide which
					' states enter the joins below, and a state key it lacks adds nothing to its
					' region.
					series = CEdBasEnrGM
					' True sends this series through the branch that leaves out the weight of any
					' state whose value is Nothing. Example: values 50, Nothing and 70 with CPOP
					' weights 10, 40 and 30 give products 500, Nothing and 2100. The Nothing
					' product is skipped and the divisor is 10 + 30 = 40, so the region gets 2600
					' / 40 = 65.
					isWeighted = True
					' jow stays 0 here, as in almost every weighted case. Only the EDPRICR group
					' further down sets it to something else.
					jow = 0
					' A jox of 145 is used by the EDBASENRG and EDPRIENRG groups and by no other
					' group.
					jox = 145

				' The Female case differs from Male only in the field it reads, CEdBasEnrGF. The
				' isWeighted flag and the jow and jox pair are identical.
				Case "EDBASENRG_Female"
					series = CEdBasEnrGF
					isWeighted = True
					jow = 0
					jox = 145

				' The _Total case reads its own field instead of combining the Male and Female
				' results. The regional Total is whatever CEdBasEnrGT holds, weighted the same way
				' as the other two.
				Case "EDBASENRG_Total"
					series = CEdBasEnrGT
					isWeighted = True
					jow = 0
					jox = 145

				' This is the only group in the method that sets jow to something other than 0:
				' its pair is 10 and 120. The same jox of 120 is shared with the tertiary INT,
				' ENRG and GRATE groups.
				Case "EDPRICR_Male"
					' Identifiers in Visual Basic ignore letter case, so CEdPriCRM names the same
					' field however it is spelled. The string in the Case label is what callers
					' must pass.
					series = CEdPriCRM
					isWeighted = True
					jow = 10
					jox = 120

				Case "EDPRICR_Female"
					series = CEdPriCRF
					isWeighted = True
					jow = 10
					jox = 120

				Case "EDPRICR_Total"
					series = CEdPriCRT
					isWeighted = True
					jow = 10
					jox = 120

				' EDPRIENRG uses the same 0 and 145 pair as EDBASENRG but reads the separate
				' CEDPRIENRG fields. The two groups can therefore return different regional
				' values.
				Case "EDPRIENRG_Male"
					series = CEDPRIENRGM
					isWeighted = True
					jow = 0
					jox = 145

				Case "EDPRIENRG_Female"
					series = CEDPRIENRGF
					isWeighted = True
					jow = 0
					jox = 145

				Case "EDPRIENRG_Total"
					series = CEDPRIENRGT
					isWeighted = True
					jow = 0
					jox = 145

				' The ENRN group differs from ENRG above by one letter in the label, by its jox
				' (100 instead of 145), and by its own CEDPRIENRN fields. A caller who mixes up
				' the two letters gets the other indicator, not Case Else.
				Case "EDPRIENRN_Male"
					series = CEDPRIENRNM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIENRN_Female"
					series = CEDPRIENRNF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIENRN_Total"
					series = CEDPRIENRNT
					isWeighted = True
					jow = 0
					jox = 100

				' EDPRIINTN and EDPRIINT below are separate groups: the N variant pairs with jox
				' 100 and the plain one with 170. As with ENRG and ENRN, leaving out the N still
				' matches a valid case.
				Case "EDPRIINTN_Male"
					series = CEDPRIINTNM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIINTN_Female"
					series = CEDPRIINTNF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIINTN_Total"
					series = CEDPRIINTNT
					isWeighted = True
					jow = 0
					jox = 100

				' This EDPRIINT triple is the only group that uses a jox of 170.
				Case "EDPRIINT_Male"
					series = CEDPRIINTM
					isWeighted = True
					jow = 0
					jox = 170

				Case "EDPRIINT_Female"
					series = CEDPRIINTF
					isWeighted = True
					jow = 0
					jox = 170

				Case "EDPRIINT_Total"
					series = CEDPRIINTT
					isWeighted = True
					jow = 0
					jox = 170

				' EDPRISUR, EDPRIPER and the secondary TRAN and VOC groups that follow all share
				' the pair 0 and 100.
				Case "EDPRISUR_Male"
					series = CEDPRISURM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRISUR_Female"
					series = CEDPRISURF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRISUR_Total"
					series = CEDPRISURT
					isWeighted = True
					jow = 0
					jox = 100

				' EDPRIPER reads the CEDPRIPER fields. The longer labels EDPRIPER15TO24,
				' EDPRIPER15TO19 and EDPRIPERTOT further down are distinct cases with their own
				' fields, not variants of this one.
				Case "EDPRIPER_Male"
					series = CEDPRIPERM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIPER_Female"
					series = CEDPRIPERF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIPER_Total"
					series = CEDPRIPERT
					isWeighted = True
					jow = 0
					jox = 100

				' The lower-secondary block runs TRAN, ENRG, VOC and GRATE, each as a Male,
				' Female, Total triple. The upper-secondary block after it repeats the same four
				' with UPPR in place of LOWR and the same jox values: 100, 140, 100, 140.
				Case "EDSECLOWRTRAN_Male"
					series = CEDSECLowrTRANM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECLOWRTRAN_Female"
					series = CEDSECLowrTRANF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECLOWRTRAN_Total"
					series = CEDSECLowrTRANT
					isWeighted = True
					jow = 0
					jox = 100

				' ENRG and GRATE in both secondary blocks, and EDSECENRG further down, use a jox
				' of 140. No primary or tertiary group does.
				Case "EDSECLOWRENRG_Male"
					series = CEDSECLowrENRGM
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECLOWRENRG_Female"
					series = CEDSECLowrENRGF
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECLOWRENRG_Total"
					series = CEDSECLowrENRGT
					isWeighted = True
					jow = 0
					jox = 140

				' The VOC fields are spelled CEdSecLowrVoc in mixed case. Each holds its own
				' series, and nothing in this method computes it from the ENRG fields.
				Case "EDSECLOWRVOC_Male"
					series = CEdSecLowrVocM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECLOWRVOC_Female"
					series = CEdSecLowrVocF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECLOWRVOC_Total"
					series = CEdSecLowrVocT
					isWeighted = True
					jow = 0
					jox = 100

				' GRATE closes the lower-secondary block. The first upper-secondary case follows
				' with the same layout.
				Case "EDSECLOWRGRATE_Male"
					series = CEDSECLowrGRateM
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECLOWRGRATE_Female"
					series = CEDSECLowrGRateF
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECLOWRGRATE_Total"
					series = CEDSECLowrGRateT
					isWeighted = True
					jow = 0
					jox = 140

				' The upper-secondary block starts here. The TRAN, ENRG, VOC and GRATE groups keep
				' the same pairs as their LOWR counterparts.
				Case "EDSECUPPRTRAN_Male"
					series = CEDSECUpprTRANM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRTRAN_Female"
					series = CEDSECUpprTRANF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRTRAN_Total"
					series = CEDSECUpprTRANT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRENRG_Male"
					series = CEDSECUpprENRGM
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECUPPRENRG_Female"
					series = CEDSECUpprENRGF
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECUPPRENRG_Total"
					series = CEDSECUpprENRGT
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECUPPRVOC_Male"
					series = CEdSecUpprVocM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRVOC_Female"
					series = CEdSecUpprVocF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRVOC_Total"
					series = CEdSecUpprVocT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRGRATE_Male"
					series = CEDSECUpprGRateM
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECUPPRGRATE_Female"
					series = CEDSECUpprGRateF
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECUPPRGRATE_Total"
					series = CEDSECUpprGRateT
					isWeighted = True
					jow = 0
					jox = 140

				' EDSECENRG and EDSECENRN have no LOWR or UPPR part and read their own fields.
				' This method does not compute their regional result from the two secondary levels
				' above.
				Case "EDSECENRG_Male"
					series = CEDSECENRGM
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECENRG_Female"
					series = CEDSECENRGF
					isWeighted = True
					jow = 0
					jox = 140

				Case "EDSECENRG_Total"
					series = CEDSECENRGT
					isWeighted = True
					jow = 0
					jox = 140

				' As in primary, the N variant pairs with a jox of 100, while the G variant above
				' uses 140.
				Case "EDSECENRN_Male"
					series = CEDSECENRNM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECENRN_Female"
					series = CEDSECENRNF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECENRN_Total"
					series = CEDSECENRNT
					isWeighted = True
					jow = 0
					jox = 100

				' EDSECPER is the plain secondary label. EDSECPER15TO24, EDSECPER20TO24 and the
				' LOWR and UPPR PER20TO24 and PERTOT labels below are separate cases with their
				' own fields.
				Case "EDSECPER_Male"
					series = CEDSECPERM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECPER_Female"
					series = CEDSECPERF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECPER_Total"
					series = CEDSECPERT
					isWeighted = True
					jow = 0
					jox = 100

				' The three tertiary groups INT, ENRG and GRATE all share the pair 0 and 120,
				' while EDTERPER further down uses 0 and 100.
				Case "EDTERINT_Male"
					series = CEDTERINTM
					isWeighted = True
					jow = 0
					jox = 120

				Case "EDTERINT_Female"
					series = CEDTERINTF
					isWeighted = True
					jow = 0
					jox = 120

				Case "EDTERINT_Total"
					series = CEDTERINTT
					isWeighted = True
					jow = 0
					jox = 120

				Case "EDTERENRG_Male"
					series = CEDTERENRGM
					isWeighted = True
					jow = 0
					jox = 120

				Case "EDTERENRG_Female"
					series = CEDTERENRGF
					isWeighted = True
					jow = 0
					jox = 120

				Case "EDTERENRG_Total"
					series = CEDTERENRGT
					isWeighted = True
					jow = 0
					jox = 120

				Case "EDTERGRATE_Male"
					series = CEDTERGRATEM
					isWeighted = True
					jow = 0
					jox = 120

				Case "EDTERGRATE_Female"
					series = CEDTERGRATEF
					isWeighted = True
					jow = 0
					jox = 120

				Case "EDTERGRATE_Total"
					series = CEDTERGRATET
					isWeighted = True
					jow = 0
					jox = 120

				' Sets no isWeighted, so this series takes the branch without the zero-weight
				' check.
				Case "EDTERGRSCIEN"
					' This is the only label among the rate cases without a _Male, _Female or
					' _Total suffix. With isWeighted still False it takes the unchecked branch.
					' Since the name does not start with POPED, it still gets a CPOP-weighted mean
					' rather than a sum.
					series = CEdTerGrSciEn

				' The 15TO24 and 20TO24 age-band groups up to EDTERPER keep the checked branch and
				' the pair 0 and 100.
				Case "EDPRIPER15TO24_Male"
					series = CEDPRIPER15TO24M
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIPER15TO24_Female"
					series = CEDPRIPER15TO24F
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIPER15TO24_Total"
					series = CEDPRIPER15TO24T
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECPER15TO24_Male"
					series = CEDSECPER15TO24M
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECPER15TO24_Female"
					series = CEDSECPER15TO24F
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECPER15TO24_Total"
					series = CEDSECPER15TO24T
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECPER20TO24_Male"
					series = CEDSECPER20TO24M
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECPER20TO24_Female"
					series = CEDSECPER20TO24F
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECPER20TO24_Total"
					series = CEDSECPER20TO24T
					isWeighted = True
					jow = 0
					jox = 100

				' EDTERPER closes the range that the comment before EDBASENRG describes. The
				' groups after EDPRIPTR also take the checked branch but are listed under their
				' own headings.
				Case "EDTERPER_Male"
					series = CEDTERPERM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDTERPER_Female"
					series = CEDTERPERF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDTERPER_Total"
					series = CEDTERPERT
					isWeighted = True
					jow = 0
					jox = 100

				' Like EDTERGRSCIEN, this keeps isWeighted False.
				Case "EDPRIPTR"
					' Left unweighted, so every state joined with CPOP counts toward the divisor.
					' Example: values 30 and 20 with weights 10 and 30 give (300 + 600) / 40 =
					' 22.5. Because both values are present, the checked branch would give the
					' same result.
					series = CEdPriPTR

				' The per-student expenditure cases from here to EDEXPERTER all take the checked,
				' weighted branch.
				Case "EDEXPERPRI"
					' The label EDEXPERPRI reads the field CEDEXPPSTUDPRI. Label and field names
					' do not match, so the source of an EDEXPER series can only be found through
					' this mapping, not from its name.
					series = CEDEXPPSTUDPRI
					isWeighted = True
					jow = 0
					' A jox of 500 is used for primary, against 1000 for every other expenditure
					' case. edprigoalexper below repeats the 500.
					jox = 500

				Case "EDEXPERSEC"
					' Secondary, lower-secondary, upper-secondary and tertiary expenditure all use
					' a jox of 1000. The secondary series and the two level-specific ones are
					' independent fields, so this method does not average EDEXPERSEC from
					' EDEXPERSECLOWR and EDEXPERSECUPPR.
					series = CEDEXPPSTUDSEC
					isWeighted = True
					jow = 0
					jox = 1000

				Case "EDEXPERSECLOWR"
					series = CEDEXPPSTUDSECLOWR
					isWeighted = True
					jow = 0
					jox = 1000

				Case "EDEXPERSECUPPR"
					series = CEDEXPPSTUDSECUPPR
					isWeighted = True
					jow = 0
					jox = 1000

				Case "EDEXPERTER"
					series = CEDEXPPSTUDTER
					isWeighted = True
					jow = 0
					jox = 1000

				' Reads the same field as EDEXPERPRI with the same settings, so the two names
				' always return identical values.
				Case "edprigoalexper"
					' Both labels resolve to CEDEXPPSTUDPRI with the same settings. A change to
					' the field or to either case's pair has to be made in both places to keep the
					' two results equal.
					series = CEDEXPPSTUDPRI
					isWeighted = True
					jow = 0
					jox = 500

				' The four length and start-age series leave isWeighted False. They go through the
				' same population-weighted sum, only without the zero-weight check.
				Case "edprilen"
					' These four lowercase labels have no sex suffix. Through the unchecked branch
					' their regional value is a CPOP-weighted mean. Example: 6 and 5 with weights
					' 30 and 10 give (180 + 50) / 40 = 5.75, so the result can fall between whole
					' numbers even when every state's value is whole.
					series = CEdprilen

				Case "edpristart"
					series = CEdpristart

				Case "edseclowrlen"
					series = CEdseclowrlen

				Case "edsecupprlen"
					series = CEdsecupprlen

				' The years-of-education series from here to EDYRSAG20TO29 take the checked,
				' weighted branch like the rates above.
				Case "EDYRSAG15TO24_Male"
					' The labels say EDYRSAG while the fields say CEDYRSAGE, with a lowercase "to"
					' in the band names. All twelve of these cases use a jox of 20, the smallest
					' non-zero jox in the method.
					series = CEDYRSAGE15to24M
					isWeighted = True
					jow = 0
					jox = 20

				Case "EDYRSAG15TO24_Female"
					series = CEDYRSAGE15to24F
					isWeighted = True
					jow = 0
					jox = 20

				Case "EDYRSAG15TO24_Total"
					series = CEDYRSAGE15to24T
					isWeighted = True
					jow = 0
					jox = 20

				' EDYRSAG15 and EDYRSAG25 have no TO in the label and read the CEDYRSAGE15 and
				' CEDYRSAGE25 fields, apart from the banded cases around them.
				Case "EDYRSAG15_Male"
					series = CEDYRSAGE15M
					isWeighted = True
					jow = 0
					jox = 20

				Case "EDYRSAG15_Female"
					series = CEDYRSAGE15F
					isWeighted = True
					jow = 0
					jox = 20

				Case "EDYRSAG15_Total"
					series = CEDYRSAGE15T
					isWeighted = True
					jow = 0
					jox = 20

				Case "EDYRSAG25_Male"
					series = CEDYRSAGE25M
					isWeighted = True
					jow = 0
					jox = 20

				Case "EDYRSAG25_Female"
					series = CEDYRSAGE25F
					isWeighted = True
					jow = 0
					jox = 20

				Case "EDYRSAG25_Total"
					series = CEDYRSAGE25T
					isWeighted = True
					jow = 0
					jox = 20

				Case "EDYRSAG20TO29_Male"
					series = CEDYRSAGE20to29M
					isWeighted = True
					jow = 0
					jox = 20

				Case "EDYRSAG20TO29_Female"
					series = CEDYRSAGE20to29F
					isWeighted = True
					jow = 0
					jox = 20

				Case "EDYRSAG20TO29_Total"
					series = CEDYRSAGE20to29T
					isWeighted = True
					jow = 0
					jox = 20

				' The quality scores from here to EDQUALAG15_Total take the checked, weighted
				' branch.
				Case "EDQUALPRISCI_Male"
					' The QUAL groups come as PRI and SEC sets of SCI, READ, MATH and ALL, plus
					' AG15PRI, AG15SEC and AG15. Each set is a separate field triple with the pair
					' 0 and 100, and this method computes no set from another.
					series = CEDQUALPRISCIM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALPRISCI_Female"
					series = CEDQUALPRISCIF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALPRISCI_Total"
					series = CEDQUALPRISCIT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALPRIREAD_Male"
					series = CEDQUALPRIREADM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALPRIREAD_Female"
					series = CEDQUALPRIREADF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALPRIREAD_Total"
					series = CEDQUALPRIREADT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALPRIMATH_Male"
					series = CEDQUALPRIMATHM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALPRIMATH_Female"
					series = CEDQUALPRIMATHF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALPRIMATH_Total"
					series = CEDQUALPRIMATHT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECSCI_Male"
					series = CEDQUALSECSCIM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECSCI_Female"
					series = CEDQUALSECSCIF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECSCI_Total"
					series = CEDQUALSECSCIT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECREAD_Male"
					series = CEDQUALSECREADM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECREAD_Female"
					series = CEDQUALSECREADF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECREAD_Total"
					series = CEDQUALSECREADT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECMATH_Male"
					series = CEDQUALSECMATHM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECMATH_Female"
					series = CEDQUALSECMATHF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECMATH_Total"
					series = CEDQUALSECMATHT
					isWeighted = True
					jow = 0
					jox = 100

				' EDQUALPRIALL reads its own field. It is not averaged here from the SCI, READ and
				' MATH regional values above.
				Case "EDQUALPRIALL_Male"
					series = CEDQUALPRIALLM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALPRIALL_Female"
					series = CEDQUALPRIALLF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALPRIALL_Total"
					series = CEDQUALPRIALLT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALAG15PRI_Male"
					series = CEDQUALAG15PRIM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALAG15PRI_Female"
					series = CEDQUALAG15PRIF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALAG15PRI_Total"
					series = CEDQUALAG15PRIT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECALL_Male"
					series = CEDQUALSECALLM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECALL_Female"
					series = CEDQUALSECALLF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALSECALL_Total"
					series = CEDQUALSECALLT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALAG15SEC_Male"
					series = CEDQUALAG15SECM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALAG15SEC_Female"
					series = CEDQUALAG15SECF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALAG15SEC_Total"
					series = CEDQUALAG15SECT
					isWeighted = True
					jow = 0
					jox = 100

				' EDQUALAG15 is the last QUAL group. Its fields have no PRI or SEC part.
				Case "EDQUALAG15_Male"
					series = CEDQUALAG15M
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALAG15_Female"
					series = CEDQUALAG15F
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDQUALAG15_Total"
					series = CEDQUALAG15T
					isWeighted = True
					jow = 0
					jox = 100

				' From here through EDTERPERTOT_Total the remaining groups also set isWeighted
				' True with the pair 0 and 100. A region where no state has a value sums to a
				' total weight of zero, fails the greater-than-zero test and gets Nothing instead
				' of a division.
				Case "EDPRIPER15TO19_Male"
					series = CEDPRIPER15TO19M
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIPER15TO19_Female"
					series = CEDPRIPER15TO19F
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIPER15TO19_Total"
					series = CEDPRIPER15TO19T
					isWeighted = True
					jow = 0
					jox = 100

				' The LOWR and UPPR PER20TO24 groups sit beside EDSECPER20TO24 above but read
				' separate fields. The overall secondary band is not built from them here.
				Case "EDSECLOWRPER20TO24_Male"
					series = CEDSECLowrPER20TO24M
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECLOWRPER20TO24_Female"
					series = CEDSECLowrPER20TO24F
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECLOWRPER20TO24_Total"
					series = CEDSECLowrPER20TO24T
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRPER20TO24_Male"
					series = CEDSECUpprPER20TO24M
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRPER20TO24_Female"
					series = CEDSECUpprPER20TO24F
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRPER20TO24_Total"
					series = CEDSECUpprPER20TO24T
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDTERPER25TO29_Male"
					series = CEDTERPER25TO29M
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDTERPER25TO29_Female"
					series = CEDTERPER25TO29F
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDTERPER25TO29_Total"
					series = CEDTERPER25TO29T
					isWeighted = True
					jow = 0
					jox = 100

				' The PERTOT groups for primary, lower secondary, upper secondary and tertiary are
				' the last of the weighted cases.
				Case "EDPRIPERTOT_Male"
					series = CEDPRIPERTOTM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIPERTOT_Female"
					series = CEDPRIPERTOTF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDPRIPERTOT_Total"
					series = CEDPRIPERTOTT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECLOWRPERTOT_Male"
					series = CEDSECLowrPERTOTM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECLOWRPERTOT_Female"
					series = CEDSECLowrPERTOTF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECLOWRPERTOT_Total"
					series = CEDSECLowrPERTOTT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRPERTOT_Male"
					series = CEDSECUpprPERTOTM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRPERTOT_Female"
					series = CEDSECUpprPERTOTF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDSECUPPRPERTOT_Total"
					series = CEDSECUpprPERTOTT
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDTERPERTOT_Male"
					series = CEDTERPERTOTM
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDTERPERTOT_Female"
					series = CEDTERPERTOTF
					isWeighted = True
					jow = 0
					jox = 100

				Case "EDTERPERTOT_Total"
					series = CEDTERPERTOTT
					isWeighted = True
					jow = 0
					jox = 100

				' The POPED sources hold one entry per state, indexed by sex: 1 is Male, 2 is
				' Female, 3 is Total. A flat series is built for the chosen column.
				Case "POPEDPRI_Male"
					' A fresh dictionary is built on every call, so nothing built here carries
					' over to the next request.
					series = New Dictionary(Of String, Single?)
					' Every state key in Regionalization is looked up in CPopEdPri.
					' Regionalization supplies each key only once, so Add never gets a duplicate.
					For Each state In cntx.Regionalization.Keys
						' The loop runs over Regionalization rather than over CPopEdPri. The set
						' of states in this series therefore always matches the regionalization,
						' whatever else CPopEdPri holds.
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdPri(state)(1))
					Next
					' The explicit False sends the population counts through the branch without
					' the zero-weight check.
					isWeighted = False
            
				' This reads column 2 of the same CPopEdPri entry. The loop mirrors the Male case
				' except for that index.
				Case "POPEDPRI_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdPri(state)(2))
					Next
					' This label starts with POPED, so the unchecked branch returns the plain sum
					' of the state values. CPOP still takes part through the join, which drops any
					' state missing from it, but its weights are not multiplied in. Example:
					' states holding 1.5 and 2.5 give 4.0.
					isWeighted = False
            
				' Column 3 is read as it stands rather than summed from columns 1 and 2. The
				' regional Total equals Male plus Female only when the source columns themselves
				' add up that way.
				Case "POPEDPRI_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdPri(state)(3))
					Next
					isWeighted = False
            
				' POPEDSECLOWR reads CPopEdSecLowr with the same 1, 2, 3 columns. Like every POPED
				' case, it builds a new dictionary from the Regionalization keys instead of
				' assigning a field.
				Case "POPEDSECLOWR_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecLowr(state)(1))
					Next
					isWeighted = False
            
				Case "POPEDSECLOWR_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecLowr(state)(2))
					Next
					isWeighted = False
            
				Case "POPEDSECLOWR_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecLowr(state)(3))
					Next
					isWeighted = False
            
				' The upper-secondary counts come from CPopEdSecUppr and are summed per region
				' exactly like the lower-secondary ones.
				Case "POPEDSECUPPR_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecUppr(state)(1))
					Next
					isWeighted = False
            
				Case "POPEDSECUPPR_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecUppr(state)(2))
					Next
					isWeighted = False
            
				Case "POPEDSECUPPR_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecUppr(state)(3))
					Next
					isWeighted = False
            
				' Same column layout as POPEDPRI above: 1 is Male, 2 is Female, 3 is Total.
				Case "POPEDTER_Male"
					' The sum applies only because the label begins with POPED in capitals: the
					' ordinal StartsWith test below is case-sensitive.
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdTer(state)(1))
					Next
					isWeighted = False
				
				Case "POPEDTER_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdTer(state)(2))
					Next
					isWeighted = False
            
				Case "POPEDTER_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdTer(state)(3))
					Next
					isWeighted = False
            
				' The POPED...INT and ...GRAD groups below follow the same per-state build and the
				' same 1, 2, 3 sex columns.
				Case "POPEDPRIINT_Male"
					' The INT counts come from CPopEdPriInt and are summed per region in the same
					' way as the level counts above.
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdPriInt(state)(1))
					Next
					isWeighted = False
            
				Case "POPEDPRIINT_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdPriInt(state)(2))
					Next
					isWeighted = False
            
				Case "POPEDPRIINT_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdPriInt(state)(3))
					Next
					isWeighted = False
            
				' The GRAD groups cover primary, lower secondary, upper secondary and tertiary,
				' each with its own CPopEd...Grad source and the three sex columns.
				Case "POPEDPRIGRAD_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdPriGrad(state)(1))
					Next
					isWeighted = False
            
				Case "POPEDPRIGRAD_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdPriGrad(state)(2))
					Next
					isWeighted = False
            
				Case "POPEDPRIGRAD_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdPriGrad(state)(3))
					Next
					isWeighted = False
            
				Case "POPEDSECLOWRGRAD_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecLowrGrad(state)(1))
					Next
					isWeighted = False
            
				Case "POPEDSECLOWRGRAD_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecLowrGrad(state)(2))
					Next
					isWeighted = False
            
				Case "POPEDSECLOWRGRAD_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecLowrGrad(state)(3))
					Next
					isWeighted = False
            
				Case "POPEDSECUPPRGRAD_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecUpprGrad(state)(1))
					Next
					isWeighted = False
            
				Case "POPEDSECUPPRGRAD_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecUpprGrad(state)(2))
					Next
					isWeighted = False
            
				Case "POPEDSECUPPRGRAD_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdSecUpprGrad(state)(3))
					Next
					isWeighted = False
            
				Case "POPEDTERGRAD_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdTerGrad(state)(1))
					Next
					isWeighted = False
            
				Case "POPEDTERGRAD_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdTerGrad(state)(2))
					Next
					isWeighted = False
            
				Case "POPEDTERGRAD_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CPopEdTerGrad(state)(3))
					Next
					isWeighted = False
					
				' The grade arrays take two indices: the grade from 1 to 8 first, then sex as 1
				' Male, 2 Female, 3 Total. For example, Gr3_Female reads (3,2).
				Case "EDPRIENRGGRD_Gr1_Male"
					' Unlike the POPED cases, these labels do not start with POPED. In the
					' unchecked branch the grade values are therefore averaged with CPOP weights,
					' not summed. Example: grade values 80 and 60 with weights 10 and 30 give (800
					' + 1800) / 40 = 65.
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						' The series is built from every Regionalization key, so the first join
						' keeps every state. Only states missing from CPOP are dropped.
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(1,1))
					Next
					' The per-grade enrolment values take the branch without the zero-weight
					' check.
					isWeighted = False
            
				' The Female column of grade 1 is (1,2). Each following case steps the second
				' index through 1, 2, 3 before the first index moves to the next grade.
				Case "EDPRIENRGGRD_Gr1_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(1,2))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr1_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(1,3))
					Next
					isWeighted = False
            
				' Grade 2 starts here. Eight grades times three sex columns give twenty-four
				' labels per family, and a grade above 8 has no case and falls to Case Else.
				Case "EDPRIENRGGRD_Gr2_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(2,1))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr2_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(2,2))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr2_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(2,3))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr3_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(3,1))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr3_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(3,2))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr3_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(3,3))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr4_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(4,1))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr4_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(4,2))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr4_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(4,3))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr5_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(5,1))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr5_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(5,2))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr5_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(5,3))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr6_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(6,1))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr6_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(6,2))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr6_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(6,3))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr7_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(7,1))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr7_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(7,2))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr7_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(7,3))
					Next
					isWeighted = False
            
				' Grade 8 is the highest grade with a case in each of the four per-grade families.
				Case "EDPRIENRGGRD_Gr8_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(8,1))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr8_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(8,2))
					Next
					isWeighted = False
            
				Case "EDPRIENRGGRD_Gr8_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIENRGGRD(state)(8,3))
					Next
					isWeighted = False
					
				' Same (grade, sex) layout as CEDPRIENRGGRD, with grades 1 to 8 and sex columns 1
				' to 3.
				Case "EDPRIDRPGRD_Gr1_Male"
					' Dropout by grade reads CEDPRIDRPGRD, an array separate from CEDPRIENRGGRD.
					' It is averaged the same way and is not derived from the enrolment grades
					' here.
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(1,1))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr1_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(1,2))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr1_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(1,3))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr2_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(2,1))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr2_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(2,2))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr2_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(2,3))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr3_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(3,1))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr3_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(3,2))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr3_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(3,3))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr4_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(4,1))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr4_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(4,2))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr4_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(4,3))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr5_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(5,1))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr5_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(5,2))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr5_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(5,3))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr6_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(6,1))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr6_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(6,2))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr6_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(6,3))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr7_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(7,1))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr7_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(7,2))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr7_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(7,3))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr8_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(8,1))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr8_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(8,2))
					Next
					isWeighted = False
            
				Case "EDPRIDRPGRD_Gr8_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDPRIDRPGRD(state)(8,3))
					Next
					isWeighted = False
					
				' Lower-secondary enrolment by grade uses the same (grade, sex) indices, so
				' Gr8_Total reads (8,3).
				Case "EDSECLOWRENRGGRD_Gr1_Male"
					' Lower-secondary grade labels also run from Gr1 to Gr8, the same count as
					' primary, even though the source is a different array.
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(1,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr1_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(1,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr1_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(1,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr2_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(2,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr2_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(2,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr2_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(2,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr3_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(3,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr3_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(3,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr3_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(3,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr4_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(4,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr4_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(4,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr4_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(4,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr5_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(5,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr5_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(5,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr5_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(5,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr6_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(6,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr6_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(6,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr6_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(6,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr7_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(7,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr7_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(7,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr7_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(7,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr8_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(8,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr8_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(8,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRENRGGRD_Gr8_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRENRGGRD(state)(8,3))
					Next
					isWeighted = False
					
				' Lower-secondary dropout by grade keeps the (grade, sex) layout and the branch
				' without the zero-weight check.
				Case "EDSECLOWRDRPGRD_Gr1_Male"
					' CEDSECLOWRDRPGRD is the fourth and last per-grade array. The EXT series
					' follow its Gr8_Total case.
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(1,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr1_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(1,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr1_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(1,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr2_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(2,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr2_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(2,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr2_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(2,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr3_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(3,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr3_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(3,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr3_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(3,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr4_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(4,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr4_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(4,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr4_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(4,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr5_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(5,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr5_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(5,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr5_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(5,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr6_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(6,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr6_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(6,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr6_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(6,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr7_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(7,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr7_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(7,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr7_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(7,3))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr8_Male"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(8,1))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr8_Female"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(8,2))
					Next
					isWeighted = False
            
				Case "EDSECLOWRDRPGRD_Gr8_Total"
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						CType(series, Dictionary(Of String, Single?)).Add(state, CEDSECLOWRDRPGRD(state)(8,3))
					Next
					' This is the last per-grade case. Its loop has the same shape as the other
					' ninety-five, so a change to how grade series are built has to be repeated in
					' each.
					isWeighted = False
				
				' The EXT series are assigned whole and marked unweighted. Like the others, they
				' still get multiplied by CPOP below.
				case "EDPRIINTNEXT_Male"	
					' The EXT labels read CedpriintnMExt, CedpriintnFExt and CedpriintnTExt, where
					' the sex letter comes before Ext rather than at the end. These are separate
					' from the CEDPRIINTN fields used by the EDPRIINTN group.
					series = CedpriintnMExt
					' With isWeighted False and no POPED prefix, the regional value is the
					' CPOP-weighted mean, divided by the total weight from the unchecked branch.
					isWeighted = False
			
				case "EDPRIINTNEXT_Female"
					series = CedpriintnFExt	
					isWeighted = False
			
				case "EDPRIINTNEXT_Total"
					series = CedpriintnTExt		
					isWeighted = False				
					
				' An unknown series name still yields an entry for every state, each with no
				' value. The caller gets keys for the regions, not an exception.
				Case Else
					' For an unknown name, jow and jox keep their default 0 and isWeighted keeps
					' its initial False, so this series always takes the unchecked branch.
					series = New Dictionary(Of String, Single?)
					For Each state In cntx.Regionalization.Keys
						' Adding Nothing keeps the state in the first join, so its region still
						' shows up in the grouping.
						CType(series, Dictionary(Of String, Single?)).Add(state, Nothing)
					Next
			End Select

			' Joins each state's value with its region and its CPOP weight, then groups by region
			' id. Except for the POPED counts, the result is the sum of value times weight, divided
			' by the sum of weights of the states that have a value.
			' Example: a region holds one state with value 90 and weight 20, and another with
			' value 60 and weight 10. That gives (90*20 + 60*10) / 30 = 2400 / 30 = 80. A region
			' whose total weight is Nothing or not above zero gets Nothing instead of a division.
			If isWeighted Then
				' The inner joins drop any state found in only one of series, Regionalization or
				' CPOP. Its value and its weight both stay out of the region.
				Return (From c In (From s In series Join r In cntx.Regionalization On s.Key Equals r.Key) _
						Join w In CPOP On c.s.Key Equals w.Key _
						Group Value = c.s.Value, Weight = w.Value By RegionId = c.r.Value Into Data = Group, TotalWeight = Sum(If(Value.HasValue, Weight, Nothing))) _
						.ToDictionary(Function(grp) grp.RegionId, Function(grp) If(grp.TotalWeight.HasValue AndAlso grp.TotalWeight > 0, grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight, Nothing))
			Else
				' The POPED population counts are summed per region. Other series use the
				' value-times-weight sum divided by the total weight, with no check on
				' TotalWeight before the division.
				Return (From c In (From s In series Join r In cntx.Regionalization On s.Key Equals r.Key) _
						Join w In CPOP On c.s.Key Equals w.Key _
						Group Value = c.s.Value, Weight = w.Value By RegionId = c.r.Value Into Data = Group, TotalWeight = Sum(Weight)) _
						.ToDictionary(Function(grp) grp.RegionId, Function(grp) If(seriesName.StartsWith("POPED", StringComparison.Ordinal), grp.Data.Sum(Function(v) v.Value), grp.Data.Sum(Function(v) v.Value * v.Weight) / grp.TotalWeight))
			End If

		End Function

	End Class
	
   
End Module
