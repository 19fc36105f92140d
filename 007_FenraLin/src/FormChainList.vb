' Shows the feeds from the shared chainsFeed table as a tree and fills each node's children only
' when the node is selected. Load adds one root node per feed, picks a flag icon from the feed's
' country number through the countriesPhones lookup, and stores the feed's data type in the node's
' Tag. Selecting a node sends a chain-list or chain-details request through ClsManageLantetixTS,
' waits for its finish flag, then adds one child per returned item. loadedNodes records filled
' nodes so that a node is not requested again.
Imports Lantetix.Excel.Common
Imports Lantetix.Excel.Common.IDP

Public Class FormChainList

    ''' <summary>
    ''' Each entry has a number string as its key and a three-letter code as its item. It is filled
    ''' by fillCountriesCol during Load and read only through getCountryCodeByNumber.
    ''' </summary>
    Dim countriesPhones As Collection = New Collection
    Public myJob As ClsJob
    ''' <summary>
    ''' Holds the nodes whose children have already been added. AfterSelect checks it first, so a
    ''' second selection neither repeats the request nor appends a second count to the node text.
    ''' </summary>
    Private loadedNodes As New System.Collections.Generic.HashSet(Of TreeNode)

    Private Sub FormChainList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call OnOpenWindows(Me, myJob, True)

        ' The values of this table are LantetixComms.Feed objects, one for each root node built
        ' below.
        Dim chainsFeed As Hashtable = ClsManageLantetixTS.Instance.Comms.chainsFeed
        ' Must run before the loop, because the flag name lookup reads countriesPhones.
        ' Collection.Add raises an error on a duplicate key, so the table is filled once, here.
        fillCountriesCol()
        ' The image list is assigned before any node is added, so each imageKey given to Nodes.Add
        ' can be resolved to a flag image.
        TreeView1.ImageList = FlagList

        For Each feed As LantetixComms.Feed In chainsFeed.Values
            ' For example, feed.country 33 maps to "FRA" and gives "drap_FRA.png". A number
            ' missing from the table gives "drap_WRD.png".
            Dim imgName As String = "drap_" & getCountryCodeByNumber(feed.country) & ".png"
            ' The key is feednu as text, which is all digits. That lets AfterSelect's IsNumeric
            ' test pass for root nodes, so they can take the chain-list branch.
            Dim tnode As TreeNode = TreeView1.Nodes.Add(key:=feed.feednu.ToString(), text:=feed.description + " [" + feed.feedcode + "]", imageKey:=imgName)
            ' The data type kept in Tag is compared with 64 in AfterSelect to choose which request
            ' to send.
            tnode.Tag = feed.dataType
        Next

        ' Sorting orders the nodes by their text. The property stays set, so children added later
        ' in AfterSelect are also inserted in sorted order.
        TreeView1.Sorted = True
    End Sub
    Private Sub TreeView1_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' Fresh shared collections are put in place before the request, so items from an earlier
        ' selection are not read back below.
        ClsManageLantetixTS.ChainList = New Collection
        ClsManageLantetixTS.ChainDetail = New Collection

        Dim myCollection As Collection
        Dim myNode As TreeNode = e.Node
        ' Setting the tree's SelectedImageKey to this node's image keeps the node's own flag
        ' showing while it is selected.
        TreeView1.SelectedImageKey = myNode.ImageKey

        ' A node with no Tag, or a node already loaded, is not loaded further.
        If IsNothing(myNode.Tag) OrElse loadedNodes.Contains(myNode) Then
            Exit Sub
        End If

        ' A node with Tag 64 and an all-digit Name, as the root keys are, asks for the chain list
        ' of that feed number. Any other node must have a Name of the form number:text, as the
        ' child keys built below do. For example, "12:ABC" passes 12 and "ABC". Only the text up
        ' to a second colon is passed.
        If (myNode.Tag = 64) AndAlso (IsNumeric(myNode.Name)) Then
            ClsManageLantetixTS.RequestChainsList(CInt(myNode.Name))
        Else
            ClsManageLantetixTS.RequestChainsDetails(Integer.Parse(myNode.Name.Split(":"c)(0)), myNode.Name.Split(":"c)(1))
        End If

        ' Blocks the UI thread and checks the shared flag every 10 ms. The loop has no other exit,
        ' so the handler continues only once the flag is True.
        While ClsManageLantetixTS.requestChainsFinish = False
            Sleep(10)
        End While

        ' Repeats the branch test above so that the results are read from the collection matching
        ' the request that was sent.
        If (myNode.Tag = 64) AndAlso (IsNumeric(myNode.Name)) Then
            myCollection = ClsManageLantetixTS.ChainList
        Else
            myCollection = ClsManageLantetixTS.ChainDetail
        End If

        ' Each item in the chosen collection is cast to ChainsDataItem as it is enumerated.
        For Each myDataChain As ChainsData.ChainsDataItem In myCollection
            Dim myFeed As New LantetixComms.Feed

            ' Looks up the feed record for the item's feed number. Here it is used only for its
            ' country, which chooses the child's flag.
            ClsManageLantetixTS.Instance.Comms.GetFeed(myDataChain.feed, myFeed)
            Dim imgName As String = "drap_" & getCountryCodeByNumber(myFeed.country) & ".png"

            If (myNode.Tag = 64) AndAlso (IsNumeric(myNode.Name)) Then
                ' Chain-list children get the key feed:chain_name and a Tag of chain_type. The
                ' colon makes IsNumeric fail, so selecting such a child takes the details branch
                ' and splits this key back into feed and chain name.
                myNode.Nodes.Add(key:=CStr(myDataChain.feed) + ":" + myDataChain.chain_name, text:=myDataChain.chain_descr + " [" + LantetixInstrument.GetFeedCode(myDataChain.feed) + ":" + myDataChain.chain_name + "] - " + myDataChain.chain_type, imageKey:=imgName).Tag = myDataChain.chain_type
            Else
                ' Detail children get the key feed:symbol and a Tag of symbol_type, in the same
                ' number:text form the details branch expects.
                myNode.Nodes.Add(key:=CStr(myDataChain.feed) + ":" + myDataChain.symbol, text:=myDataChain.fullname + " [" + LantetixInstrument.GetFeedCode(myDataChain.feed) + ":" + myDataChain.symbol + "] - " + myDataChain.symbol_type, imageKey:=imgName).Tag = myDataChain.symbol_type
            End If
        Next
        ' Appends the child count once. For example, "Name [CODE]" with three children becomes
        ' "Name [CODE] (3)". The loadedNodes check prevents a second suffix.
        myNode.Text = myNode.Text + " (" + CStr(myNode.Nodes.Count) + ")"
        ' The node is recorded only after its children and count are added, so a node whose
        ' request never finished is never marked as loaded.
        loadedNodes.Add(myNode)
        myNode.ExpandAll()
    End Sub

    ''' <summary>
    ''' Adds one entry per line, with the three-letter code as item and the number string as key.
    ''' getCountryCodeByNumber looks entries up by key, so the key must be the plain decimal form of
    ''' the number, with no leading zeros or sign.
    ''' </summary>
    Private Sub fillCountriesCol()
        countriesPhones.Add("USA", "1")
        countriesPhones.Add("CAN", "2")
        countriesPhones.Add("RUS", "7")
        countriesPhones.Add("EGY", "20")
        countriesPhones.Add("ZAF", "27")
        countriesPhones.Add("GRC", "30")
        countriesPhones.Add("NLD", "31")
        countriesPhones.Add("BEL", "32")
        countriesPhones.Add("FRA", "33")
        countriesPhones.Add("ESP", "34")
        countriesPhones.Add("HUN", "36")
        countriesPhones.Add("ITA", "39")
        countriesPhones.Add("ROU", "40")
        countriesPhones.Add("CHE", "41")
        countriesPhones.Add("AUT", "43")
        countriesPhones.Add("GBR", "44")
        countriesPhones.Add("DNK", "45")
        countriesPhones.Add("SWE", "46")
        countriesPhones.Add("NOR", "47")
        countriesPhones.Add("POL", "48")
        countriesPhones.Add("DEU", "49")
        countriesPhones.Add("PER", "51")
        countriesPhones.Add("MEX", "52")
        countriesPhones.Add("CUB", "53")
        countriesPhones.Add("ARG", "54")
        countriesPhones.Add("BRA", "55")
        countriesPhones.Add("CHL", "56")
        countriesPhones.Add("COL", "57")
        countriesPhones.Add("VEN", "58")
        countriesPhones.Add("MYS", "60")
        countriesPhones.Add("AUS", "61")
        countriesPhones.Add("IDN", "62")
        countriesPhones.Add("PHL", "63")
        countriesPhones.Add("NZL", "64")
        countriesPhones.Add("SGP", "65")
        countriesPhones.Add("THA", "66")
        countriesPhones.Add("JPN", "81")
        countriesPhones.Add("KOR", "82")
        countriesPhones.Add("VNM", "84")
        countriesPhones.Add("CHN", "86")
        countriesPhones.Add("TUR", "90")
        countriesPhones.Add("IND", "91")
        countriesPhones.Add("PAK", "92")
        countriesPhones.Add("AFG", "93")
        countriesPhones.Add("LKA", "94")
        countriesPhones.Add("MMR", "95")
        countriesPhones.Add("IRN", "98")
        countriesPhones.Add("SSD", "211")
        countriesPhones.Add("MAR", "212")
        countriesPhones.Add("DZA", "213")
        countriesPhones.Add("TUN", "216")
        countriesPhones.Add("LBY", "218")
        countriesPhones.Add("GMB", "220")
        countriesPhones.Add("SEN", "221")
        countriesPhones.Add("MRT", "222")
        countriesPhones.Add("MLI", "223")
        countriesPhones.Add("GIN", "224")
        countriesPhones.Add("CIV", "225")
        countriesPhones.Add("BFA", "226")
        countriesPhones.Add("NER", "227")
        countriesPhones.Add("TGO", "228")
        countriesPhones.Add("BEN", "229")
        countriesPhones.Add("MUS", "230")
        countriesPhones.Add("LBR", "231")
        countriesPhones.Add("SLE", "232")
        countriesPhones.Add("GHA", "233")
        countriesPhones.Add("NGA", "234")
        countriesPhones.Add("TCD", "235")
        countriesPhones.Add("CAF", "236")
        countriesPhones.Add("CMR", "237")
        countriesPhones.Add("CPV", "238")
        countriesPhones.Add("STP", "239")
        countriesPhones.Add("GNQ", "240")
        countriesPhones.Add("GAB", "241")
        countriesPhones.Add("COG", "242")
        countriesPhones.Add("COD", "243")
        countriesPhones.Add("AGO", "244")
        countriesPhones.Add("GNB", "245")
        countriesPhones.Add("IOT", "246")
        countriesPhones.Add("SYC", "248")
        countriesPhones.Add("SDN", "249")
        countriesPhones.Add("RWA", "250")
        countriesPhones.Add("ETH", "251")
        countriesPhones.Add("SOM", "252")
        countriesPhones.Add("DJI", "253")
        countriesPhones.Add("KEN", "254")
        countriesPhones.Add("TZA", "255")
        countriesPhones.Add("UGA", "256")
        countriesPhones.Add("BDI", "257")
        countriesPhones.Add("MOZ", "258")
        countriesPhones.Add("ZMB", "260")
        countriesPhones.Add("MDG", "261")
        countriesPhones.Add("MYT", "262")
        countriesPhones.Add("ZWE", "263")
        countriesPhones.Add("NAM", "264")
        countriesPhones.Add("MWI", "265")
        countriesPhones.Add("LSO", "266")
        countriesPhones.Add("BWA", "267")
        countriesPhones.Add("SWZ", "268")
        countriesPhones.Add("COM", "269")
        countriesPhones.Add("SHN", "290")
        countriesPhones.Add("ERI", "291")
        countriesPhones.Add("ABW", "297")
        countriesPhones.Add("FRO", "298")
        countriesPhones.Add("GRL", "299")
        countriesPhones.Add("GIB", "350")
        countriesPhones.Add("PRT", "351")
        countriesPhones.Add("LUX", "352")
        countriesPhones.Add("IRL", "353")
        countriesPhones.Add("ISL", "354")
        countriesPhones.Add("ALB", "355")
        countriesPhones.Add("MLT", "356")
        countriesPhones.Add("CYP", "357")
        countriesPhones.Add("FIN", "358")
        countriesPhones.Add("BGR", "359")
        countriesPhones.Add("LTU", "370")
        countriesPhones.Add("LVA", "371")
        countriesPhones.Add("EST", "372")
        countriesPhones.Add("MDA", "373")
        countriesPhones.Add("ARM", "374")
        countriesPhones.Add("BLR", "375")
        countriesPhones.Add("AND", "376")
        countriesPhones.Add("MCO", "377")
        countriesPhones.Add("SMR", "378")
        countriesPhones.Add("VAT", "379")
        countriesPhones.Add("UKR", "380")
        countriesPhones.Add("SRB", "381")
        countriesPhones.Add("MNE", "382")
        countriesPhones.Add("XKX", "383")
        countriesPhones.Add("HRV", "385")
        countriesPhones.Add("SVN", "386")
        countriesPhones.Add("BIH", "387")
        countriesPhones.Add("MKD", "389")
        countriesPhones.Add("CZE", "420")
        countriesPhones.Add("SVK", "421")
        countriesPhones.Add("LIE", "423")
        countriesPhones.Add("FLK", "500")
        countriesPhones.Add("BLZ", "501")
        countriesPhones.Add("GTM", "502")
        countriesPhones.Add("SLV", "503")
        countriesPhones.Add("HND", "504")
        countriesPhones.Add("NIC", "505")
        countriesPhones.Add("CRI", "506")
        countriesPhones.Add("PAN", "507")
        countriesPhones.Add("SPM", "508")
        countriesPhones.Add("HTI", "509")
        countriesPhones.Add("BLM", "590")
        countriesPhones.Add("BOL", "591")
        countriesPhones.Add("GUY", "592")
        countriesPhones.Add("ECU", "593")
        countriesPhones.Add("PRY", "595")
        countriesPhones.Add("SUR", "597")
        countriesPhones.Add("URY", "598")
        countriesPhones.Add("CUW", "599")
        countriesPhones.Add("TLS", "670")
        countriesPhones.Add("ATA", "672")
        countriesPhones.Add("BRN", "673")
        countriesPhones.Add("NRU", "674")
        countriesPhones.Add("PNG", "675")
        countriesPhones.Add("TON", "676")
        countriesPhones.Add("SLB", "677")
        countriesPhones.Add("VUT", "678")
        countriesPhones.Add("FJI", "679")
        countriesPhones.Add("PLW", "680")
        countriesPhones.Add("WLF", "681")
        countriesPhones.Add("COK", "682")
        countriesPhones.Add("NIU", "683")
        countriesPhones.Add("WSM", "685")
        countriesPhones.Add("KIR", "686")
        countriesPhones.Add("NCL", "687")
        countriesPhones.Add("TUV", "688")
        countriesPhones.Add("PYF", "689")
        countriesPhones.Add("TKL", "690")
        countriesPhones.Add("FSM", "691")
        countriesPhones.Add("MHL", "692")
        countriesPhones.Add("PRK", "850")
        countriesPhones.Add("HKG", "852")
        countriesPhones.Add("MAC", "853")
        countriesPhones.Add("KHM", "855")
        countriesPhones.Add("LAO", "856")
        countriesPhones.Add("BGD", "880")
        countriesPhones.Add("TWN", "886")
        countriesPhones.Add("MDV", "960")
        countriesPhones.Add("LBN", "961")
        countriesPhones.Add("JOR", "962")
        countriesPhones.Add("SYR", "963")
        countriesPhones.Add("IRQ", "964")
        countriesPhones.Add("KWT", "965")
        countriesPhones.Add("SAU", "966")
        countriesPhones.Add("YEM", "967")
        countriesPhones.Add("OMN", "968")
        countriesPhones.Add("PSE", "970")
        countriesPhones.Add("ARE", "971")
        countriesPhones.Add("ISR", "972")
        countriesPhones.Add("BHR", "973")
        countriesPhones.Add("QAT", "974")
        countriesPhones.Add("BTN", "975")
        countriesPhones.Add("MNG", "976")
        countriesPhones.Add("NPL", "977")
        countriesPhones.Add("TJK", "992")
        countriesPhones.Add("TKM", "993")
        countriesPhones.Add("AZE", "994")
        countriesPhones.Add("GEO", "995")
        countriesPhones.Add("KGZ", "996")
        countriesPhones.Add("UZB", "998")
        countriesPhones.Add("BHS", "1242")
        countriesPhones.Add("BRB", "1246")
        countriesPhones.Add("AIA", "1264")
        countriesPhones.Add("ATG", "1268")
        countriesPhones.Add("VGB", "1284")
        countriesPhones.Add("VIR", "1340")
        countriesPhones.Add("CYM", "1345")
        countriesPhones.Add("BMU", "1441")
        countriesPhones.Add("GRD", "1473")
        countriesPhones.Add("TCA", "1649")
        countriesPhones.Add("MSR", "1664")
        countriesPhones.Add("MNP", "1670")
        countriesPhones.Add("GUM", "1671")
        countriesPhones.Add("ASM", "1684")
        countriesPhones.Add("SXM", "1721")
        countriesPhones.Add("LCA", "1758")
        countriesPhones.Add("DMA", "1767")
        countriesPhones.Add("VCT", "1784")
        countriesPhones.Add("TTO", "1868")
        countriesPhones.Add("KNA", "1869")
        countriesPhones.Add("JAM", "1876")
        countriesPhones.Add("GGY", "441481")
        countriesPhones.Add("JEY", "441534")
        countriesPhones.Add("IMN", "441624")
    End Sub
    ''' <summary>
    ''' Converts the number to its decimal string and uses it as a Collection key. For example, 44
    ''' returns "GBR" and 441534 returns "JEY". A number with no entry returns the fallback "WRD",
    ''' so a flag image name is always produced.
    ''' </summary>
    Private Function getCountryCodeByNumber(ByVal number As Integer)
        If countriesPhones.Contains(number.ToString()) Then
            Return countriesPhones(number.ToString())
        Else
            Return "WRD"
        End If
    End Function

End Class
