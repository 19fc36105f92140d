Imports FenraLin
Imports Lantetix.Excel.Common.Business
Imports Microsoft.Win32

''' <summary>
''' The engine's start and the way its jobs come in and end, as far as they are free of WPF: Program.Main,
''' ConvertXmlToJOB, JobExecute, ParseJsonFile and every answer writer (ModCommon.setSeparator) name a
''' WPF type or ModMain, which cannot load here.
''' </summary>
Public Class JobsTests

    ''' <summary>The start registers the lantetixXL: links for the URL handler (004).</summary>
    <Fact>
    Public Sub StartRegistersTheUrlHandlerForLinks()
        ' HKCU\SOFTWARE\Classes exists on every Windows; Mono's registry starts empty.
        Registry.CurrentUser.CreateSubKey("SOFTWARE\Classes").Close()

        Assert.True(ModSettings.registerProtocolHandler())

        Dim handler = IO.Path.Combine(AppFolder.getFolder(AppFolder.folderTags.RtdModule), "Lantetix.Excel.URL.Protocol.exe")
        Using key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Classes\lantetixXL")
            Assert.Equal("", key.GetValue("URL Protocol"))
            Assert.Equal(handler & ",1", key.OpenSubKey("Defaulticon").GetValue(""))
            Assert.Equal("""" & handler & """ ""%1""", key.OpenSubKey("shell\open\command").GetValue(""))
        End Using
    End Sub

    ''' <summary>
    ''' Every job comes in through the watched folder: at start the files that Excel dropped in the last
    ''' 15 s are queued (the watcher's own events name ModMain and cannot run here).
    ''' </summary>
    <Fact>
    Public Sub WatchQueuesTheJobFilesDroppedJustBeforeStart()
        Dim inDir = IO.Path.Combine(IO.Path.GetTempPath(), "FenraLinInDir" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(inDir, "sub"))
        Dim quickReport = IO.Path.Combine(inDir, "QUICKREPORT - PC_1234_00001.xml")
        Dim list = IO.Path.Combine(inDir, "5678_EfList.json")
        Dim stale = IO.Path.Combine(inDir, "TIMESERIES - PC_1234_00000.xml")
        For Each file In {quickReport, list, stale, IO.Path.Combine(inDir, "sub", "1_EfList.json")}
            IO.File.WriteAllText(file, "{}")
        Next
        ' Mono dates a file's creation by its last write at the latest.
        IO.File.SetLastWriteTime(stale, Now.AddMinutes(-1))

        ModBackGroundTasks.XmlFilesQueue = New ClsBlockingQueue(10)
        ClsDirWatch.StartWatch(inDir)

        Dim queued As New List(Of String)
        While ModBackGroundTasks.XmlFilesQueue.Count > 0
            queued.Add(ModBackGroundTasks.XmlFilesQueue.Dequeue())
        End While
        Assert.Equal({list, quickReport}, queued.OrderBy(Function(f) f).ToArray())
        IO.Directory.Delete(inDir, True)
    End Sub

    ''' <summary>
    ''' Multi-thread jobs: the workers' queue holds the producer once full, and closing (CloseApp ->
    ''' DeleteWorkers) wakes a worker waiting for a job with Nothing, which ends its loop.
    ''' </summary>
    <Fact>
    Public Sub WorkersQueueHoldsWhenFullAndCloseReleasesWaitingWorkers()
        Dim signals As New ClsBlockingQueue(1)
        signals.Enqueue(New Object)
        Dim producer As New Threading.Thread(Sub() signals.Enqueue(New Object))
        producer.Start()
        Assert.False(producer.Join(300))
        Assert.NotNull(signals.Dequeue())
        Assert.True(producer.Join(2000))
        Assert.Equal(1, signals.Count())

        ModThreadQueue.BatchJobQueue = New ClsBlockingQueue(2)
        Dim waiting = ModThreadQueue.BatchJobQueue
        Dim taken As Object = "none"
        Dim worker As New Threading.Thread(Sub() taken = waiting.Dequeue())
        worker.Start()
        Assert.False(worker.Join(300))
        ModThreadQueue.DeleteWorkers()
        Assert.True(worker.Join(2000))
        Assert.Null(taken)
        Assert.Null(ModThreadQueue.BatchJobQueue)
    End Sub

    ''' <summary>
    ''' A workbook's refresh ends, and Excel is told, only when the last of its jobs ends; a job outside a
    ''' workbook (id 0) and an unknown workbook never end one.
    ''' </summary>
    <Fact>
    Public Sub WorkbookRefreshEndsWithItsLastJob()
        Dim before = Now
        ModWB.WB_Increment(9001)
        ModWB.WB_Increment(9001)
        Assert.Equal(ModWB.NULL_DATE, ModWB.WB_Decrement(9001))
        Dim started = ModWB.WB_Decrement(9001)
        Assert.InRange(started, before, Now)
        Assert.Equal(ModWB.NULL_DATE, ModWB.WB_Decrement(9001))
        ModWB.WB_Increment(0)
        Assert.Equal(ModWB.NULL_DATE, ModWB.WB_Decrement(0))
    End Sub

End Class

''' <summary>
''' A TS job against the analytics portal stand-in (started by PortalStandIn), in one collection with the
''' other tests that point the profile at a portal.
''' </summary>
<Collection("Analytics portal")>
Public Class TimeSeriesJobTests
    Implements IClassFixture(Of PortalStandIn)

    Public Sub New(portal As PortalStandIn)
    End Sub

    ''' <summary>
    ''' As ClsJob.MainTSThread: the job's options, its codes and the data of each series; its OutputWrite
    ''' stops here at ModCommon.setSeparator (WPF), behind which each series of a vertical table writes
    ''' its rows, newest first: the weekly quotes, then each other data type of two companies.
    ''' </summary>
    <Fact>
    Public Sub TimeSeriesJobLoadsWeeklyQuotesAndEachDataTypeAndWritesTheirRows()
        ' The HTTP client's connection mode and a session, as the settings and the sign-in give them.
        ModInit.UserProfile.ConnectionMode = 4
        Dim profile As Object = Nothing
        Assert.Equal(0, ModCookieWebClientOld.WebLogin(ModInit.UserProfile.RootUrl & "xlconnection.jsp?username=demo&password=demo123&version=x_4", profile))

        Dim job As New ClsJob(0, "TS")
        job.Outputfile = IO.Path.GetTempFileName()
        Dim run = Function(model As String, period As String, frequency As String) As ClsTimeSeries
                      job.myOptionString = "Lantetix Analytics Time Series" & vbCrLf & "Data Type:<" & model & ">" & vbCrLf & period &
                          "Frequency:<" & frequency & ">" & vbCrLf & "Currency:<LOCAL>" & vbCrLf & "Layout:<Vertical>" & vbCrLf
                      Dim ts As New ClsTimeSeries(job)
                      ts.SetOption(job.myOptionString)
                      ts.SetEfCode(job.EfCodeList)
                      ts.GetData()
                      Return ts
                  End Function
        job.EfCodeList.Add("C1001EF")
        Dim quotes As TSQuotes = run("QSA", "Start Period:<20240102>" & vbCrLf & "End Period:<20240131>" & vbCrLf, "Weekly").ColOneTS(1)
        Assert.False(quotes.IsDataComError)
        Assert.Equal("Lantetix Holdings plc", quotes.TSName)
        Assert.Equal("GBP", quotes.OriginalTSCurrency)
        ' One price a week, counted back from the end of the period.
        Assert.Equal({#1/3/2024#, #1/10/2024#, #1/17/2024#, #1/24/2024#, #1/31/2024#}, quotes.Prices.Select(Function(p) p.Date).ToArray())
        ' A quarter or a year counted back that lands on the start is kept, and 29 February stays the end.
        Dim quarterly As TSQuotes = run("QSA", "Start Period:<20240102>" & vbCrLf & "End Period:<20240402>" & vbCrLf, "Quarterly").ColOneTS(1)
        Assert.Equal({#1/2/2024#, #4/2/2024#}, quarterly.Prices.Select(Function(p) p.Date).ToArray())
        Dim annually As TSQuotes = run("QSA", "Start Period:<20230228>" & vbCrLf & "End Period:<20240229>" & vbCrLf, "Annually").ColOneTS(1)
        Assert.Equal({#2/28/2023#, #2/29/2024#}, annually.Prices.Select(Function(p) p.Date).ToArray())

        quotes.WriteVerticalTs(job.Outputfile)
        Dim expected = quotes.Prices.AsEnumerable().Reverse().Select(Function(p) "Lantetix Holdings plc@" & p.Date.ToString("yyyyMMdd") & "@" &
            p.Close.Value.ToString(Globalization.CultureInfo.InvariantCulture) & "@GBP").ToArray()
        Assert.Equal(expected, IO.File.ReadAllLines(job.Outputfile))

        ' Each other data type of the wizard, monthly over half a year, on two companies: the newest row of
        ' each holds its day and its own first value, in the columns of its layout.
        job.EfCodeList.Add("C1002EF")
        Dim newest As New Dictionary(Of String, String()) From {
            {"MSNA", {"20250630@11296500000", "20250630@7840000000"}}, {"DSA DSNA DFA", {"20250331@0.24", "20250630@0.098"}},
            {"ESA EFA", {"20250630@0.6975", "20250630@0.1797"}}, {"TSA TFA", {"20250630@15.375", "20250630@6.1333"}}, {"ETB", {"20250630@69", "20250630@76"}}}
        For Each group In newest
            For Each dataType In group.Key.Split(" "c)
                Dim ts = run(dataType, "Start Period:<20250101>" & vbCrLf & "End Period:<20250630>" & vbCrLf, "Monthly")
                For i = 1 To 2
                    Dim oneTs As ClsOneTS = ts.ColOneTS(i)
                    IO.File.WriteAllText(job.Outputfile, "")
                    oneTs.WriteVerticalTs(job.Outputfile)
                    Dim cells = IO.File.ReadLines(job.Outputfile).First().Split("@"c)
                    Assert.Equal(group.Value(i - 1), cells(1) & "@" & cells(2))
                    Assert.Equal(oneTs.TSmy1Title.Length + 1, cells.Length)
                Next
            Next
        Next
        IO.File.Delete(job.Outputfile)
    End Sub

End Class
