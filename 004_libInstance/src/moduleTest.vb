' Builds demonstration XBRL instance data in memory from tab-separated strings kept in this
' module. loadDemo sets a registrant name, registers three yearly eras and loads contract header
' and detail rows into a classInstance. loadExampleC reads its eras and its balance-sheet and
' income figures from the example-C strings, creates a concept per row and one fact per era for
' non-abstract rows, then loads the same contracts. Eras must exist before contracts are loaded,
' since every detail row is attached to one era passed into loadContracts. Numbers go through
' Double.TryParse under the current culture, and unparseable fields become 0.
Imports System.Xml
Imports libCommon

Public Module moduleTest
#Region "Load Data"
    ''' <summary>
    ''' Creates an empty classInstance, fills it through the Sub overload of the same name and
    ''' returns it.
    ''' </summary>
    Public Function loadDemo() As classInstance

        Dim result As New classInstance()
        loadDemo(result)
        Return result

    End Function
    ''' <summary>
    ''' The order of steps matters: eras are registered by loadEras before the era with id era_2 is
    ''' looked up for loadContracts, so moving the contract step earlier would leave no era to look
    ''' up.
    ''' </summary>
    Public Sub loadDemo(ByVal instance As classInstance)

        'First create the entity, that has to be done first...
        loadEntity(instance)

        'Next create the periods/eras.
        loadEras(instance)

        'Create the concepts...
        loadConcepts(instance.concepts)

        'Create contract data...
        Dim era As classEras.classEra = Nothing
        ' era_2 is the era built in loadEras for 1/1/20 to 12/31/20, and it is the one every
        ' contract detail row below is attached to.
        instance.eras.tryGetEra(era, "era_2")
        ' Contracts come last because each detail row is tied to the era found in the line above.
        loadContracts(instance, era)

    End Sub
    ''' <summary>
    ''' Only the registrant name is set on the entity.
    ''' </summary>
    Private Sub loadEntity(ByRef instance As classInstance)

        ' The name is wrapped in the XBRL string item type rather than stored as a plain String.
        instance.entity.EntityRegistrantName = New clXBRL.XBRLDataTypes.xbrliStringItemType("Example Contractor, Inc.")

    End Sub
    ''' <summary>
    ''' Registers the three calendar-year eras 2018, 2019 and 2020 with ids era_0, era_1 and era_2.
    ''' </summary>
    Private Sub loadEras(ByRef instance As classInstance)

        ' Arguments are positional: id, start, end, isLocked, isReconciled, shortTitle, longTitle,
        ' with column title and description left at their empty defaults. CDate reads these
        ' month-first strings with the current culture, and the calendar expands the two-digit
        ' years 18, 19 and 20 to 2018, 2019 and 2020.
        loadEra(instance.eras, "era_0", CDate("1/1/18"), CDate("12/31/18"), False, False, "20XX", "For Year Ending 12/31/20XX")
        loadEra(instance.eras, "era_1", CDate("1/1/19"), CDate("12/31/19"), False, False, "20YY", "For Year Ending 12/31/20YY")
        loadEra(instance.eras, "era_2", CDate("1/1/20"), CDate("12/31/20"), False, False, "20ZZ", "For Year Ending 12/31/20ZZ")

    End Sub
    ''' <summary>
    ''' Builds one era from the given values and registers it in both eras.rootEras and
    ''' eras.dicEras, using era.id as the key in dicEras.
    ''' </summary>
    Private Sub loadEra(ByVal eras As classEras, Optional id As String = Nothing,
                      Optional startDate As Date? = Nothing,
                      Optional endDate As Date? = Nothing,
                      Optional isLocked As Boolean = False,
                      Optional isReconciled As Boolean = False,
                      Optional shortTitle As String = "",
                      Optional longTitle As String = "",
                      Optional columnTitle As String = "",
                      Optional description As String = "")

        'Create the new era...
        Dim era As New classEras.classEra(eras, id, startDate, endDate, isLocked, isReconciled, shortTitle, longTitle, columnTitle, description)

        'Finally add the era...
        eras.rootEras.Add(era)
        ' The same era object goes into the root list and the id-keyed collection, so both refer
        ' to one instance.
        eras.dicEras.Add(era.id, era)

    End Sub
    Private Sub loadConcepts(ByRef concepts As classConcepts)


    End Sub
    Private Sub loadConcept(ByVal concepts As classConcepts, ByVal xbrlName As classXbrlName, ByVal isNillable As Boolean, ByVal substitutionGroup As XmlQualifiedName, ByVal type As XmlQualifiedName, ByVal periodType As enumPeriodType, ByVal isAbstract As Boolean, ByVal balance As enumConceptBalance)


    End Sub
    ''' <summary>
    ''' Reads contract headers from getContracts1, then per-contract detail from getContractDetail1,
    ''' attaching every detail row to the single era passed in. A fresh classContracts is assigned
    ''' first, so contracts already on the instance are replaced. Headers are added before details,
    ''' so each of the 33 detail contract numbers is already among the 34 headers; ZZ is the only
    ''' header without a detail row.
    ''' </summary>
    Private Sub loadContracts(ByVal instance As classInstance, ByVal era As classEras.classEra)

        '*** COntract Header...
        instance.contracts = New classContracts(instance, Nothing)
        ' Split on vbCrLf yields one entry per row; the data has no trailing line break, so there
        ' is no empty last entry to reach the value(6) index below.
        Dim data() As String = Split(getContracts1(), vbCrLf)
        ' This stays False, so every contract in this data is created with ContractBondedFlag False.
        Dim contractBondedFlag As Boolean = Nothing
        ' Each row needs at least seven tab-separated fields, because value(6) is read without a
        ' length check; every row of getContracts1 has exactly seven.
        For Each datum As String In data
            '*** Example data...
            'WW-0011		1/1/2018		2,267,667	113383
            'WW-0014		1/1/2018		4,006,028	200301
            'WW-1007		1/1/2018		263,194	13160
            'XX-0001		1/1/2019		1,559,001	77950
            'XX-0002		1/1/2019		2,486,556	124328
            'XX-0003		1/1/2019		1,956,000	97800
            'XX-0004		1/1/2019		5,240,016	262001
            'XX-0006		1/1/2019		11,556,541	577827
            'XX-0009		1/1/2019		6,000,000	300000
            'XX-1001		1/1/2019		196,098	9805
            'XX-1006		1/1/2019		393,951	19698
            'XX-1008		1/1/2019		277,924	13896
            'XX-1011		1/1/2019		498,919	24946
            'XX-3001		1/1/2019		785,462	39273
            'XX-3002		1/1/2019		121,707	6085
            'ZZ	1/1/2021			1,000,000	123,456
            'In Progress under $100,000		1/1/2019		71,726	3586	True
            'VV-0003		1/1/2018	12/31/2020	3,036,684	151834
            'WW-0002		1/1/2018	12/31/2020	5,298,796	264940
            'WW-0003		1/1/2018	12/31/2020	4,155,321	207766
            'WW-0004		1/1/2018	12/31/2020	2,805,980	140299
            'WW-0005		1/1/2018	12/31/2020	195,856	9793
            'WW-0010		1/1/2018	12/31/2020	3,858,923	192946
            'WW-0013		1/1/2018	12/31/2020	132,709	6635
            'WW-1002		1/1/2018	12/31/2020	400,000	20000
            'WW-1006		1/1/2018	12/31/2020	300,689	15034
            'WW-1015		1/1/2018	12/31/2020	164,598	8230
            'WW-2013		1/1/2018	12/31/2020	427,275	21364
            'WW-3002		1/1/2018	12/31/2020	330,125	16506
            'XX-1005		1/1/2019	12/31/2020	691,580	34579
            'XX-1009		1/1/2019	12/31/2020	108,784	5439
            'XX-1010		1/1/2019	12/31/2020	101,127	5056
            'XX-4001		1/1/2019	12/31/2020	811,945	40597
            'Completed under $100,000		1/1/2019	12/31/2020	960,285	48014	True
            '******************

            'Load the values...
            Dim value() As String = Split(datum, vbTab)
            ' The fields are number, award date, start date, end date, amount, gross profit and
            ' the miscellaneous flag, and Split keeps empty ones. For
            ' "WW-0011<tab><tab>1/1/2018<tab><tab>2,267,667<tab>113383<tab>", the award date value(1)
            ' is empty, value(2) is 1/1/2018, value(3) is empty, value(4) is 2,267,667 and value(5) is 113383.
            Dim contractNum As String = value(0)
            ' The empty award and end-date fields in most rows reach stringToDate as empty
            ' strings. In the ZZ row the single date sits in value(1), so 1/1/2021 becomes the
            ' award date and dateFrom gets the empty value(2).
            Dim awardDate As Date? = stringToDate(value(1))
            Dim dateFrom As Date? = stringToDate(value(2))
            Dim dateTo As Date? = stringToDate(value(3))
            ' amount and grossProfit start at 0 and keep it when their field is blank or does not
            ' parse.
            Dim amount As Double = 0
            Dim grossProfit As Double = 0
            ' Double.TryParse uses the current culture with thousands separators allowed, so where
            ' comma is the group separator 2,267,667 becomes 2267667 and ZZ's gross profit 123,456
            ' becomes 123456.
            Double.TryParse(value(4), amount)
            Double.TryParse(value(5), grossProfit)
            Dim isMiscellaneous As Boolean = Nothing
            ' Only the two under $100,000 rows carry True in value(6); the empty field in every
            ' other row fails Boolean.TryParse and leaves isMiscellaneous False.
            Boolean.TryParse(value(6), isMiscellaneous)

            '*** Create the contract and add it...
            Dim contract As New classContracts.classContract(instance.contracts, Nothing, contractNum, "", "", awardDate, dateFrom, dateTo, amount, grossProfit, contractBondedFlag, isMiscellaneous)
            ' The two empty strings after the contract number are passed as its text arguments,
            ' and the contract is added to the collection created above.
            instance.contracts.add(contract, 0)

        Next

        '*** Contract Data...
        Dim records() As String = Split(getContractDetail1(), vbCrLf)
        ' Detail rows have 18 tab fields, indexes 0 to 17, and every index is read, so a shorter
        ' row would throw. For WW-0011: value(2) 2,267,667 is costToDate, value(5) 1,640,927
        ' costBilled, value(9) 1,892,807 currentEstimate, value(11) 445,912 includedInBackLog,
        ' value(12) 180,828 grossProfitEstimate, value(16) 136,410 fee and value(17) 128,172
        ' profit.
        For Each record As String In records
            'Load the data...
            Dim value() As String = record.Split(vbTab)
            Dim contractNum As String = value(0)
            ' dateNumber is value(1), which is empty in every row of getContractDetail1.
            Dim dateNumber As String = value(1)
            Dim costToDate As Double = 0
            Double.TryParse(value(2), costToDate)
            Dim costOfContract As Double = 0
            Double.TryParse(value(3), costOfContract)
            Dim costAtCompletion As Double = 0
            Double.TryParse(value(4), costAtCompletion)
            Dim costBilled As Double = 0
            Double.TryParse(value(5), costBilled)
            Dim costEarned As Double = 0
            Double.TryParse(value(6), costEarned)
            Dim revenueEarned As Double = 0
            Double.TryParse(value(7), revenueEarned)
            Dim origineEstimate As Double = 0
            Double.TryParse(value(8), origineEstimate)
            Dim currentEstimate As Double = 0
            Double.TryParse(value(9), currentEstimate)
            Dim overUnderBilling As Double = 0
            Double.TryParse(value(10), overUnderBilling)
            Dim includedInBackLog As Double = 0
            Double.TryParse(value(11), includedInBackLog)
            Dim grossProfitEstimate As Double = 0
            Double.TryParse(value(12), grossProfitEstimate)
            Dim completionPercent As Double = 0
            Double.TryParse(value(13), completionPercent)
            ' The text column reads Cost to cost in every row; the completion method handed to
            ' classEraData below is the costToCost enum value.
            Dim completionOrRevenue As String = value(14)
            Dim costOrProfit As String = value(15)
            Dim fee As Double = 0
            Double.TryParse(value(16), fee)
            Dim profit As Double = 0
            Double.TryParse(value(17), profit)

            'Example from data
            'WW-0011		2,267,667	0	0	1,640,927	0	0	0	1,892,807	0	445,912	180,828	0	Cost to cost		136,410	128,172
            'X807		757,391	34,259	34,259	463,780	34,259	23,097	23,097	635,184			105,789	2.23%	Cost to cost		29,647	11,275
            'X808		54,317	2,717	2,717	43,034	2,717	2,499	2,499	17,795			28,613	13.68%	Cost to cost		2,780	1,058
            'X809		112,692	5,635	5,635	107,257	5,635	5,100	5,100	84,212			22,005	5.88%	Cost to cost		4,330	1,645
            'X811		278,682	13,934	13,934	198,267	13,934	8,569	8,569	99,341			90,787	6.80%	Cost to cost		12,245	4,655
            'X818		140,550	7,028	7,028	133,013	7,028	6,015	6,015	78,060			22,005	3.85%	Cost to cost		4,837	1,838
            'X900		361,396	18,070	18,070	361,396	18,070	13,095	13,095				84,939	21.28%	Cost to cost		41,086	15,613
            'X901		0	0	0	17,313	17,313	0	0	10,550		20,991	4,132	11.36%	Cost to cost		1,853	705
            'X904		0	0	0	499	499	305	305				58,262	7.84%	Cost to cost		792	301
            'X905		0	0	0								21,189		Cost to cost
            'Under $100000		0	0	0	0		0	0	0	0	81,957	26,243	100.00%	Cost to cost		1,138,425	1,762
            'X900		3,590,752		3,590,752	3,390,212	200,540			3,590,752			259,587		Cost to cost		939,581	891,877
            'X903		42,418		42,418	155,816	201,323			42,418			18,078		Cost to cost		41,869	39,554
            'X904		48,834		48,834	14,436	448,834			48,834			8,706		Cost to cost		9,605	9,092

            '*** get the contract's fiscal-year data...
            Dim fiscalYearData As classContracts.classContract.classFiscalYearData = Nothing
            ' tryGet receives the contract collection, contract number, era, dateNumber, an empty
            ' string, costToDate, fee, profit and True. For WW-0011 that is the era passed in, an
            ' empty dateNumber, 2267667, 136410 and 128172. The fiscalYearData it yields is then
            ' handed to classEraData together with costBilled, currentEstimate, includedInBackLog
            ' and grossProfitEstimate.
            classContracts.classContract.classFiscalYearData.tryGet(fiscalYearData, instance.contracts, contractNum, era, dateNumber, "", costToDate, fee, profit, True)

            'Now define the data...
            Dim eraData As New classContracts.classContract.classFiscalYearData.classEraData(era, fiscalYearData,
                                                                                           0,
                                                                                           0,
                                                                                           costBilled,
                                                                                           0,
                                                                                           0,
                                                                                           0,
                                                                                           currentEstimate,
                                                                                           0,
                                                                                           classContracts.classContract.enumEstimateType.cost,
                                                                                           includedInBackLog,
                                                                                           grossProfitEstimate,
                                                                                           0,
                                                                                           enumContractCompletionCalculationMethod.costToCost,
                                                                                           classContracts.classContract.enumCostPlusType.fee,
                                                                                           0,
                                                                                           0,
                                                                                           False,
                                                                                           0,
                                                                                           False,
                                                                                           0,
                                                                                           0,
                                                                                           False,
                                                                                           0,
                                                                                           classContracts.enumCombinedOpenContractBillingOption.noForce,
                                                                                           0,
                                                                                           0)

            'Add it...
            instance.contracts.dicEraData.GetOrAdd(eraData.key, eraData)

        Next

    End Sub
    ''' <summary>
    ''' Loads example C into an existing instance. It registers three eras from getExampleCEraData,
    ''' then for each row of getExampleCFinancialData it creates a concept and, if the concept is
    ''' not abstract, three facts. It finishes by loading contract data tied to periods(0), the 2020
    ''' era. The era strings must yield at least three periods, since every non-abstract row indexes
    ''' periods(0) through periods(2).
    ''' </summary>
    Public Sub loadExampleC(ByVal instance As classInstance)

        '*** Main Procedure:
        '*** This will load example data C to a classInstance()... 

        'Create the periods...
        Dim periods(0) As classEras.classEra
        ' periods starts with one slot and periodsCount counts the eras read. ReDim Preserve grows
        ' the array to periodsCount + 1 slots before each store, so after three rows it holds the
        ' three eras in file order.
        Dim periodsCount As Integer = 0
        Dim example() As String
        ' Replacing CrLf with LF before splitting on LF accepts either line ending and leaves no
        ' carriage return at the end of the last field.
        example = getExampleCEraData.Replace(vbCrLf, Chr(10)).Split(Chr(10))
        For Each datum As String In example
            ' Field 0 (era_2) is kept as recordType and becomes the shortTitle, while field 1
            ' (20VV) becomes the era id. Trimming turns the third row's 20XX with trailing spaces
            ' into 20XX.
            Dim recordType As String = datum.Split(vbTab)(0).Trim
            Dim id As String = datum.Split(vbTab)(1).Trim
            ' CDate uses the current culture, so 12/31/2020 needs a month-first culture. Only the
            ' eras collection, id and dates go to the constructor here.
            Dim startDate As Date = CDate(datum.Split(vbTab)(2))
            Dim endDate As Date = CDate(datum.Split(vbTab)(3))
            Dim period As New classEras.classEra(instance.eras, id, startDate, endDate)
            period.shortTitle = recordType

            'Now add the new period...
            instance.eras.rootEras.Add(period)
            ' Registered the same way as in loadEra, under the ids 20VV, 20WW and 20XX.
            instance.eras.dicEras.Add(period.id, period)

            '*** Add to the array...
            ReDim Preserve periods(periodsCount)
            periods(periodsCount) = period
            periodsCount += 1

        Next

        'Now add the financial data...
        example = getExampleCFinancialData.Replace(vbCrLf, Chr(10)).Split(Chr(10))
        ' Each row is name, description and three value cells. Heading rows have empty value
        ' cells, but still split into five fields, so indexes 2 to 4 exist for every row.
        For Each datum As String In example
            'Get the data...
            Dim valueDescription() As String = datum.Split(vbTab)
            ' namespaceName holds the whole prefixed concept name, such as us-gaap:Land or
            ' wip:BillingsInExcessOfCostAndEarnings, and that full text is the key passed to
            ' tryGetConcept.
            Dim namespaceName As String = valueDescription(0)
            Dim descriptionText As String = valueDescription(1)

            '*** Now get the concept...
            Dim xbrlConcept As clXBRL.classXbrlSchema.classXbrlConcept = Nothing
            ' If the first lookup reports False, execution reaches Stop and then repeats the
            ' lookup with the same name.
            If clXBRL.xbrlTaxonomy.xbrlConcepts.tryGetConcept(xbrlConcept, namespaceName) = False Then
                Stop

                'Try again...
                clXBRL.xbrlTaxonomy.xbrlConcepts.tryGetConcept(xbrlConcept, namespaceName)

            End If

            '*** Get a facts for the three periods for this concept...
            '** Concept...
            Dim concept As New classConcepts.classConcept(instance.concepts, xbrlConcept)

            '*** Check the label...
            Dim label As String = Nothing
            ' AndAlso makes the comparison run only when the taxonomy returns a label for the
            ' concept's href. When that label differs from the row's description, the description
            ' is recorded against concept.xbrlName, so the statement's own wording is kept. When
            ' no label is found, nothing is recorded.
            If clXBRL.xbrlTaxonomy.tryGetLabel(label, xbrlConcept.getHref) AndAlso
                label <> descriptionText Then
                instance.labels.tryAddUpdate(descriptionText, concept.xbrlName)
            End If
            ' addUpdate runs for abstract and non-abstract concepts alike; only the fact creation
            ' below depends on isAbstract.
            instance.concepts.addUpdate(concept)

            '*** Facts if not abstract...
            If concept.isAbstract = False Then
                'Get the values
                Dim value1 As Double = 0
                Dim value2 As Double = 0
                Dim value3 As Double = 0
                ' Blank cells fail to parse and give 0, and a leading minus is accepted.
                ' us-gaap:OtherIncome gives value1 0, value2 2578 and value3 570, and the disposal
                ' row gives 7825, -1068 and -2335.
                tryGetDbl(value1, valueDescription(2))
                tryGetDbl(value2, valueDescription(3))
                tryGetDbl(value3, valueDescription(4))

                '*** Now create the facts...
                instance.facts.addOrUpdate(New classFacts.classFact(instance.facts,
                                                                    concept, periods(0).startDate, periods(0).endDate,
                                                                    , , , , value1))
                ' Value columns map to periods by position. With the era strings in 2020, 2019,
                ' 2018 order, value1 is dated 1/1/2020 to 12/31/2020, value2 falls in 2019 and
                ' value3 in 2018. For cash that is 1352265, 2051619 and 1279959.
                instance.facts.addOrUpdate(New classFacts.classFact(instance.facts,
                                                                    concept, periods(1).startDate, periods(1).endDate,
                                                                    , , , , value2))
                ' The skipped optional arguments keep their defaults; only the concept, period
                ' dates and value are supplied for each fact.
                instance.facts.addOrUpdate(New classFacts.classFact(instance.facts,
                                                                    concept, periods(2).startDate, periods(2).endDate,
                                                                    , , , , value3))

            End If

        Next

        'Now add the contract data...
        loadContracts(instance, periods(0))

    End Sub
    ''' <summary>
    ''' Wraps Double.TryParse with the current culture's number rules and returns whether the parse
    ''' worked. The callers here use only result, which is 0 for blank or non-numeric text.
    ''' </summary>
    Private Function tryGetDbl(ByRef result As Double, ByVal s As String) As Boolean

        Dim success As Boolean = Nothing

        ' Resetting first keeps the 0-on-failure rule visible here; TryParse also writes 0 when it
        ' fails.
        result = 0

        success = Double.TryParse(s, result)

        Return success

    End Function
#End Region

#Region "Test Data"
    ''' <summary>
    ''' Returns 18 tab-separated contract rows. The first seven have three date fields before the
    ''' amount. From the ninth row on, the numbers and amounts are padded with spaces, for example a
    ''' space before and after X811.
    ''' </summary>
    Public Function getContarcts0() As String

        'Note: this is the set of data I tested with
        'X807		1/1/2018	2/1/2018	12/31/2018	1,121,344 	67281		
        'X808		1/1/2019	2/1/2019	12/31/2018	1,675,000 	100500		
        'X809		1/1/2019	2/1/2019	12/31/2018	1,698,000 	101880		
        'X811		1/1/2019	2/1/2019	12/31/2018	2,346,770 	140806		
        'X818		1/1/2019	2/1/2019	12/31/2018	987,600 	59256		
        'X901		1/1/2019	2/1/2019	12/31/2018	1,678,450 	100707		
        'X904		1/1/2019	2/1/2019	12/31/2018	2,654,000 	159240		
        'Under $100000					1,138,425 	68306		True
        ' X811 		1/1/2019			 2,733,300 	 164,041 		
        ' X903 		1/1/2019			 1,375,500 	 83,152 		
        ' X905 		1/1/2019			 690,000 	 43,169 		
        ' X909 		1/1/2019			 2,245,630 	 135,149 		
        ' X910 		1/1/2019			 322,500 	 24,873 		
        ' Under $100000 					 1,413,280 	 155,957 		
        ' Y001 		11/1/2019			 1,455,656 	 87,339 		
        ' Y002 		11/1/2019			 877,650 	 70,212 		
        ' Y003 		11/1/2019			 89,775 	 7,182 		
        ' Y006 		11/1/2019			 966,750 	 58,005 		True

        Return "X807		1/1/2018	2/1/2018	12/31/2018	1,121,344 	67281		" & vbCrLf &
               "X808		1/1/2019	2/1/2019	12/31/2018	1,675,000 	100500		" & vbCrLf &
               "X809		1/1/2019	2/1/2019	12/31/2018	1,698,000 	101880		" & vbCrLf &
               "X811		1/1/2019	2/1/2019	12/31/2018	2,346,770 	140806		" & vbCrLf &
               "X818		1/1/2019	2/1/2019	12/31/2018	987,600 	59256		" & vbCrLf &
               "X901		1/1/2019	2/1/2019	12/31/2018	1,678,450 	100707		" & vbCrLf &
               "X904		1/1/2019	2/1/2019	12/31/2018	2,654,000 	159240		" & vbCrLf &
               "Under $100000					1,138,425 	68306		True" & vbCrLf &
               " X811 		1/1/2019			 2,733,300 	 164,041 		" & vbCrLf &
               " X903 		1/1/2019			 1,375,500 	 83,152 		" & vbCrLf &
               " X905 		1/1/2019			 690,000 	 43,169 		" & vbCrLf &
               " X909 		1/1/2019			 2,245,630 	 135,149 		" & vbCrLf &
               " X910 		1/1/2019			 322,500 	 24,873 		" & vbCrLf &
               " Under $100000 					 1,413,280 	 155,957 		" & vbCrLf &
               " Y001 		11/1/2019			 1,455,656 	 87,339 		" & vbCrLf &
               " Y002 		11/1/2019			 877,650 	 70,212 		" & vbCrLf &
               " Y003 		11/1/2019			 89,775 	 7,182 		" & vbCrLf &
               " Y006 		11/1/2019			 966,750 	 58,005 		True"

    End Function
    ''' <summary>
    ''' Header rows for loadContracts, each with number, award date, start date, end date, amount,
    ''' gross profit and miscellaneous flag in seven tab fields. The first 17 rows have no end date
    ''' and the other 17 end on 12/31/2020.
    ''' </summary>
    Public Function getContracts1() As String

        Return "WW-0011		1/1/2018		2,267,667	113383	" & vbCrLf &
                "WW-0014		1/1/2018		4,006,028	200301	" & vbCrLf &
                "WW-1007		1/1/2018		263,194	13160	" & vbCrLf &
                "XX-0001		1/1/2019		1,559,001	77950	" & vbCrLf &
                "XX-0002		1/1/2019		2,486,556	124328	" & vbCrLf &
                "XX-0003		1/1/2019		1,956,000	97800	" & vbCrLf &
                "XX-0004		1/1/2019		5,240,016	262001	" & vbCrLf &
                "XX-0006		1/1/2019		11,556,541	577827	" & vbCrLf &
                "XX-0009		1/1/2019		6,000,000	300000	" & vbCrLf &
                "XX-1001		1/1/2019		196,098	9805	" & vbCrLf &
                "XX-1006		1/1/2019		393,951	19698	" & vbCrLf &
                "XX-1008		1/1/2019		277,924	13896	" & vbCrLf &
                "XX-1011		1/1/2019		498,919	24946	" & vbCrLf &
                "XX-3001		1/1/2019		785,462	39273	" & vbCrLf &
                "XX-3002		1/1/2019		121,707	6085	" & vbCrLf &
                "ZZ	1/1/2021			1,000,000	123,456	" & vbCrLf &
                "In Progress under $100,000		1/1/2019		71,726	3586	True" & vbCrLf &
                "VV-0003		1/1/2018	12/31/2020	3,036,684	151834	" & vbCrLf &
                "WW-0002		1/1/2018	12/31/2020	5,298,796	264940	" & vbCrLf &
                "WW-0003		1/1/2018	12/31/2020	4,155,321	207766	" & vbCrLf &
                "WW-0004		1/1/2018	12/31/2020	2,805,980	140299	" & vbCrLf &
                "WW-0005		1/1/2018	12/31/2020	195,856	9793	" & vbCrLf &
                "WW-0010		1/1/2018	12/31/2020	3,858,923	192946	" & vbCrLf &
                "WW-0013		1/1/2018	12/31/2020	132,709	6635	" & vbCrLf &
                "WW-1002		1/1/2018	12/31/2020	400,000	20000	" & vbCrLf &
                "WW-1006		1/1/2018	12/31/2020	300,689	15034	" & vbCrLf &
                "WW-1015		1/1/2018	12/31/2020	164,598	8230	" & vbCrLf &
                "WW-2013		1/1/2018	12/31/2020	427,275	21364	" & vbCrLf &
                "WW-3002		1/1/2018	12/31/2020	330,125	16506	" & vbCrLf &
                "XX-1005		1/1/2019	12/31/2020	691,580	34579	" & vbCrLf &
                "XX-1009		1/1/2019	12/31/2020	108,784	5439	" & vbCrLf &
                "XX-1010		1/1/2019	12/31/2020	101,127	5056	" & vbCrLf &
                "XX-4001		1/1/2019	12/31/2020	811,945	40597	" & vbCrLf &
                "Completed under $100,000		1/1/2019	12/31/2020	960,285	48014	True"

    End Function
    ''' <summary>
    ''' 33 detail rows of 18 tab fields, in the column order loadContracts reads. Only the VV and WW
    ''' rows carry nonzero values in the last two columns, fee and profit; the XX and under $100,000
    ''' rows have 0 there.
    ''' </summary>
    Public Function getContractDetail1() As String


        Return "WW-0011		2,267,667	0	0	1,640,927	0	0	0	1,892,807	0	445,912	180,828	0	Cost to cost		136,410	128,172" & vbCrLf &
                "WW-0014		4,006,028	0	0	99,018	0	0	0	121,491	0	3,705,600	201,410	0	Cost to cost		97,599	92,681" & vbCrLf &
                "WW-1007		263,194	0	0	111,183	0	0	0	147,454	0	134,523	17,488	0	Cost to cost		2,969	2,600" & vbCrLf &
                "XX-0001		1,559,001	0	0	967,167	0	0	0	927,185	0	565,860	25,974	0	Cost to cost		0	0" & vbCrLf &
                "XX-0002		2,486,556	0	0	2,198,425	0	0	0	2,474,559	0	80,627	207,504	0	Cost to cost		0	0" & vbCrLf &
                "XX-0003		1,956,000	0	0	450,075	0	0	0	475,866	0	1,370,782	135,143	0	Cost to cost		0	0" & vbCrLf &
                "XX-0004		5,240,016	0	0	1,203,497	0	0	0	1,287,157	0	3,786,519	250,000	0	Cost to cost		0	0" & vbCrLf &
                "XX-0006		11,556,541	0	0	3,484	0	0	0	0	0	11,106,437	446,620	0	Cost to cost		0	0" & vbCrLf &
                "XX-0009		6,000,000	0	0	139	0	0	0	0	0	5,714,861	285,000	0	Cost to cost		0	0" & vbCrLf &
                "XX-1001		196,098	0	0	172,194	0	0	0	188,300	0	8,613	15,291	0	Cost to cost		0	0" & vbCrLf &
                "XX-1006		393,951	0	0	284,248	0	0	0	318,432	0	87,338	22,365	0	Cost to cost		0	0" & vbCrLf &
                "XX-1008		277,924	0	0	925	0	0	0	0	0	262,510	14,489	0	Cost to cost		0	0" & vbCrLf &
                "XX-1011		498,919	0	0	0	0	0	0	0	0	466,998	33,151	0	Cost to cost		0	0" & vbCrLf &
                "XX-3001		785,462	0	0	264,376	0	0	0	280,599	0	466,393	54,693	0	Cost to cost		0	0" & vbCrLf &
                "XX-3002		121,707	0	0	86,777	0	0	0	116,150	0	26,559	8,371	0	Cost to cost		0	0" & vbCrLf &
                "In Progress under $100,000		71,726	0	0	28,239	0	0	0	40,140	0	31,440	12,047	0	Cost to cost		0	0" & vbCrLf &
                "VV-0003		3,036,684	0	0	2,877,064	0	0	0	3,036,684	0	0	159,620	0	Cost to cost		2,995,660	2,839,103" & vbCrLf &
                "WW-0002		5,298,796	0	0	5,227,128	0	0	0	5,298,796	0	0	71,668	0	Cost to cost		2,436,589	2,343,355" & vbCrLf &
                "WW-0003		4,155,321	0	0	3,960,614	0	0	0	4,155,321	0	0	194,707	0	Cost to cost		3,012,254	2,902,275" & vbCrLf &
                "WW-0004		2,805,980	0	0	2,691,464	0	0	0	2,805,980	0	0	114,516	0	Cost to cost		2,643,536	2,530,238" & vbCrLf &
                "WW-0005		195,856	0	0	167,983	0	0	0	195,856	0	0	27,873	0	Cost to cost		32,096	29,090" & vbCrLf &
                "WW-0010		3,858,923	0	0	3,590,750	0	0	0	3,858,923	0	0	268,173	0	Cost to cost		1,016,403	964,633" & vbCrLf &
                "WW-0013		132,709	0	0	121,866	0	0	0	132,709	0	0	10,843	0	Cost to cost		128,441	121,354" & vbCrLf &
                "WW-1002		400,000	0	0	366,334	0	0	0	400,000	0	0	33,666	0	Cost to cost		200,306	186,801" & vbCrLf &
                "WW-1006		300,689	0	0	259,633	0	0	0	300,689	0	0	41,056	0	Cost to cost		261,277	221,258" & vbCrLf &
                "WW-1015		164,598	0	0	147,760	0	0	0	164,598	0	0	16,838	0	Cost to cost		31,488	24,989" & vbCrLf &
                "WW-2013		427,275	0	0	399,577	0	0	0	427,275	0	0	27,698	0	Cost to cost		278,108	257,191" & vbCrLf &
                "WW-3002		330,125	0	0	317,757	0	0	0	330,125	0	0	12,368	0	Cost to cost		227,154	213,146" & vbCrLf &
                "XX-1005		691,580	0	0	623,764	0	0	0	691,580	0	0	67,816	0	Cost to cost		0	0" & vbCrLf &
                "XX-1009		108,784	0	0	90,466	0	0	0	108,784	0	0	18,318	0	Cost to cost		0	0" & vbCrLf &
                "XX-1010		101,127	0	0	75,007	0	0	0	101,127	0	0	26,120	0	Cost to cost		0	0" & vbCrLf &
                "XX-4001		811,945	0	0	756,506	0	0	0	811,945	0	0	55,439	0	Cost to cost		0	0" & vbCrLf &
                "Completed under $100,000		960,285	0	0	900,505	0	0	0	960,285	0	0	59,780	0	Cost to cost		0	0"

    End Function
    ''' <summary>
    ''' Three eras in 2020, 2019, 2018 order. loadExampleC stores them as periods(0) to periods(2),
    ''' so this order decides which financial value column belongs to which year. loadExampleC uses
    ''' field 0 as the short title and field 1 as the id.
    ''' </summary>
    Public Function getExampleCEraData() As String

        Return "era_2" & vbTab & "20VV" & vbTab & "1/1/2020" & vbTab & "12/31/2020" & vbCrLf &
               "era_1" & vbTab & "20WW" & vbTab & "1/1/2019" & vbTab & "12/31/2019" & vbCrLf &
               "era_0" & vbTab & "20XX    " & vbTab & "1/1/2018" & vbTab & "12/31/2018"

    End Function
    ''' <summary>
    ''' Each row holds a prefixed concept name, a description and values for 2020, 2019 and 2018 in
    ''' that order. The values use comma grouping, leading minus signs and empty cells, which
    ''' loadExampleC reads as 0. Names are looked up as written, including the rows with the wip
    ''' prefix.
    ''' </summary>
    Public Function getExampleCFinancialData() As String

        'Note the following data is assumed to be from dei and us-gaap namespaces only...
        Return "us-gaap:AssetsAbstract" & vbTab & "ASSETS			" & vbCrLf &
               "us-gaap:AssetsCurrentAbstract" & vbTab & "CURRENT ASSETS			" & vbCrLf &
               "us-gaap:CashAndCashEquivalentsAtCarryingValue" & vbTab & "Cash and cash equivalents (Notes A-5 and B)" & vbTab & "1,352,265" & vbTab & "2,051,619" & vbTab & "1,279,959" & vbCrLf &
               "us-gaap:ReceivablesNetCurrent" & vbTab & "Receivables (Notes B and C)" & vbTab & "3,504,693" & vbTab & "4,574,320" & vbTab & "4,335,572" & vbCrLf &
               "wip:CostsAndEstimatedEarningsInExcessOfBillingsNet" & vbTab & "Costs and estimated earnings in excess of billings on contracts in progress (Notes A-3 and D)" & vbTab & "72,292" & vbTab & "127,633" & vbTab & "88,074" & vbCrLf &
               "us-gaap:PrepaidExpenseCurrent" & vbTab & "Prepaid expenses and deposits" & vbTab & "14,576" & vbTab & "17,842" & vbTab & "9,178" & vbCrLf &
               "us-gaap:AssetsCurrent" & vbTab & "TOTAL CURRENT ASSETS" & vbTab & "4,943,826" & vbTab & "6,771,414" & vbTab & "5,712,783" & vbCrLf &
               "us-gaap:PropertyPlantAndEquipmentGrossAbstract" & vbTab & "PROPERTY AND EQUIPMENT, at cost (Notes A-7 and E)" & vbTab & "" & vbTab & "" & vbTab & "" & vbCrLf &
               "us-gaap:Land" & vbTab & "Land" & vbTab & "150,000" & vbTab & "150,000" & vbTab & "150,000" & vbCrLf &
               "us-gaap:BuildingsAndImprovementsGross" & vbTab & "Building and improvements" & vbTab & "415,283" & vbTab & "415,283" & vbTab & "415,283" & vbCrLf &
               "us-gaap:PropertyPlantAndEquipmentOther" & vbTab & "Vehicles" & vbTab & "299,785" & vbTab & "299,193" & vbTab & "220,270" & vbCrLf &
               "us-gaap:FurnitureAndFixturesGross" & vbTab & "Office furniture and equipment" & vbTab & "42,635" & vbTab & "42,635" & vbTab & "63,166" & vbCrLf &
               "us-gaap:PropertyPlantAndEquipmentGross" & vbTab & "" & vbTab & "907,703" & vbTab & "907,111" & vbTab & "848,719" & vbCrLf &
               "us-gaap:AccumulatedDepreciationDepletionAndAmortizationPropertyPlantAndEquipment" & vbTab & "Less accumulated depreciation" & vbTab & "-231,089" & vbTab & "-205,895" & vbTab & "-182,882" & vbCrLf &
               "us-gaap:AssetsNoncurrent" & vbTab & "" & vbTab & "676,614" & vbTab & "701,216" & vbTab & "665,837" & vbCrLf &
               "us-gaap:Assets" & vbTab & "" & vbTab & "5,620,440" & vbTab & "7,472,630" & vbTab & "6,378,620" & vbCrLf &
               "us-gaap:LiabilitiesAndStockholdersEquityAbstract" & vbTab & "LIABILITIES AND STOCKHOLDERS' EQUITY			" & vbCrLf &
               "us-gaap:LiabilitiesCurrentAbstract" & vbTab & "CURRENT LIABILITIES			" & vbCrLf &
               "us-gaap:DebtCurrent" & vbTab & "Current maturities of long-term debt (Note E)" & vbTab & "75,981" & vbTab & "77,006" & vbTab & "69,752" & vbCrLf &
               "us-gaap:AccountsPayableCurrent" & vbTab & "Accounts payable" & vbTab & "2,692,586" & vbTab & "4,574,889" & vbTab & "3,777,573" & vbCrLf &
               "us-gaap:EmployeeRelatedLiabilitiesCurrent" & vbTab & "Accrued payroll, payroll taxes, fringe benefits and amounts withheld from employees" & vbTab & "74,970" & vbTab & "62,021" & vbTab & "66,614" & vbCrLf &
               "us-gaap:AccruedIncomeTaxesCurrent" & vbTab & "Accrued income taxes" & vbTab & "6,717" & vbTab & "9,214" & vbTab & "21,380" & vbCrLf &
               "us-gaap:AccruedLiabilitiesCurrent" & vbTab & "Current accrued liabilities" & vbTab & "81,687" & vbTab & "71,235" & vbTab & "87,994" & vbCrLf &
               "wip:BillingsInExcessOfCostAndEarnings" & vbTab & "Billings in excess of costs and estimated earnings on contracts in progress (Notes A-3 and D)" & vbTab & "298,529" & vbTab & "486,374" & vbTab & "427,874" & vbCrLf &
               "us-gaap:LiabilitiesCurrent" & vbTab & "TOTAL CURRENT LIABILITIES" & vbTab & "3,148,783" & vbTab & "5,209,504" & vbTab & "4,363,193" & vbCrLf &
               "us-gaap:DeferredIncomeTaxLiabilitiesNet" & vbTab & "DEFERRED INCOME TAXES (Notes A-8, A-9 and F)" & vbTab & "21,900" & vbTab & "21,100" & vbTab & "19,450" & vbCrLf &
               "us-gaap:LongTermDebtAndCapitalLeaseObligations" & vbTab & "LONG-TERM DEBT (Note E)" & vbTab & "356,221" & vbTab & "432,202" & vbTab & "454,721" & vbCrLf &
               "us-gaap:CommitmentsAndContingencies" & vbTab & "COMMITMENTS AND CONTINGENCY (Note G)			" & vbCrLf &
               "us-gaap:StockholdersEquityIncludingPortionAttributableToNoncontrollingInterestAbstract" & vbTab & "STOCKHOLDERS' AND MEMBER’S EQUITY			" & vbCrLf &
               "us-gaap:CommonStockNoParValue" & vbTab & "Common stock, no par value; authorized 1,500 shares, issued and outstanding 778 shares" & vbTab & "778" & vbTab & "778" & vbTab & "735" & vbCrLf &
               "us-gaap:AdditionalPaidInCapital" & vbTab & "Additional paid in capital" & vbTab & "13,500" & vbTab & "13,500" & vbTab & "13,500" & vbCrLf &
               "us-gaap:RetainedEarningsAccumulatedDeficit" & vbTab & "Retained earnings" & vbTab & "1,929,635" & vbTab & "1,687,386" & vbTab & "1,527,021" & vbCrLf &
               "us-gaap:Liabilities" & vbTab & "" & vbTab & "1,943,913" & vbTab & "1,701,664" & vbTab & "1,541,256" & vbCrLf &
               "us-gaap:StockholdersEquityAbstract" & vbTab & "Member’s equity			" & vbCrLf &
               "us-gaap:StockholdersEquity" & vbTab & " Member’s equity" & vbTab & "149,623" & vbTab & "108,160" & vbTab & "" & vbCrLf &
               "us-gaap:StockholdersEquityIncludingPortionAttributableToNoncontrollingInterest" & vbTab & "" & vbTab & "2,093,536" & vbTab & "1,809,824" & vbTab & "1,541,256" & vbCrLf &
               "us-gaap:LiabilitiesAndStockholdersEquity" & vbTab & "" & vbTab & "5,620,440" & vbTab & "7,472,630" & vbTab & "6,378,620" & vbCrLf &
               "us-gaap:Revenues" & vbTab & "Revenues earned" & vbTab & "17,909,073" & vbTab & "17,453,372" & vbTab & "23,604,250" & vbCrLf &
               "us-gaap:CostOfRevenue" & vbTab & "Cost of construction" & vbTab & "16,869,421" & vbTab & "16,450,218" & vbTab & "22,274,699" & vbCrLf &
               "us-gaap:GrossProfit" & vbTab & "Gross profit" & vbTab & "1,039,652" & vbTab & "1,003,154" & vbTab & "1,329,551" & vbCrLf &
               "us-gaap:SellingGeneralAndAdministrativeExpense" & vbTab & "SELLING, ADMINISTRATIVE AND GENERAL EXPENSES (Schedule 2)" & vbTab & "651,728" & vbTab & "623,524" & vbTab & "580,641" & vbCrLf &
               "us-gaap:OperatingIncomeLoss" & vbTab & "Earnings from operations" & vbTab & "387,924" & vbTab & "379,630" & vbTab & "748,910" & vbCrLf &
               "us-gaap:NonoperatingIncomeExpenseAbstract" & vbTab & "OTHER INCOME (EXPENSES)			" & vbCrLf &
               "us-gaap:InvestmentIncomeInterest" & vbTab & "Interest income" & vbTab & "5,298" & vbTab & "1,433" & vbTab & "" & vbCrLf &
               "us-gaap:OtherIncome" & vbTab & "Other income" & vbTab & "" & vbTab & "2,578" & vbTab & "570" & vbCrLf &
               "us-gaap:GainLossOnDispositionOfAssets1" & vbTab & "Gain (loss) on disposal of fixed assets" & vbTab & "7,825" & vbTab & "-1,068" & vbTab & "-2,335" & vbCrLf &
               "us-gaap:InterestExpense" & vbTab & "Interest expense" & vbTab & "-20,718" & vbTab & "-23,184" & vbTab & "-26,555" & vbCrLf &
               "us-gaap:OtherNonoperatingIncomeExpense" & vbTab & "" & vbTab & "-7,595" & vbTab & "-20,241" & vbTab & "-28,320" & vbCrLf &
               "us-gaap:IncomeLossFromContinuingOperationsBeforeIncomeTaxesExtraordinaryItemsNoncontrollingInterest" & vbTab & "EARNINGS BEFORE STATE TAXES" & vbTab & "380,329" & vbTab & "359,389" & vbTab & "720,590" & vbCrLf &
               "us-gaap:IncomeTaxExpenseBenefit" & vbTab & "INCOME TAXES (Notes A-8, A-9 and F)" & vbTab & "-96,617" & vbTab & "-90,864" & vbTab & "-187,353" & vbCrLf &
               "us-gaap:NetIncomeLoss" & vbTab & "NET EARNINGS" & vbTab & "283,712" & vbTab & "268,525" & vbTab & "533,237"

    End Function
#End Region

End Module
