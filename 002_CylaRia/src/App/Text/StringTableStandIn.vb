' Stand-in for the hidden-string table (App.Text.StringTable, App.Text.Resources.StringTable).
' It decodes nothing and holds no text of the product: every entry answers a fixed token that
' names it, "[#<number>]" or "[#<name>]", and Cache is allocated for every slot the table reads.
Namespace Global.App.Text
Partial Friend Class StringTable
    Shared Sub New()
        Cache = New String(3806) {}
    End Sub

    Public Shared Function DecodeString(entry As Integer, offset As Integer, length As Integer) As String
        Return Token(entry.ToString)
    End Function

    Private Shared Function Token(name As String) As String
        Return "[#" & name & "]"
    End Function

    Public Shared Function CachedString58() As String
        Return Token("58")
    End Function
    Public Shared Function CachedString59() As String
        Return Token("59")
    End Function
    Public Shared Function CachedString64() As String
        Return Token("64")
    End Function
    Public Shared Function CachedString67() As String
        Return Token("67")
    End Function
    Public Shared Function CachedString68() As String
        Return Token("68")
    End Function
    Public Shared Function CachedString75() As String
        Return Token("75")
    End Function
    Public Shared Function CachedString76() As String
        Return Token("76")
    End Function
    Public Shared Function CachedString80() As String
        Return Token("80")
    End Function
    Public Shared Function CachedString82() As String
        Return Token("82")
    End Function
    Public Shared Function CachedString84() As String
        Return Token("84")
    End Function
    Public Shared Function CachedString85() As String
        Return Token("85")
    End Function
    Public Shared Function CachedString86() As String
        Return Token("86")
    End Function
    Public Shared Function CachedString87() As String
        Return Token("87")
    End Function
    Public Shared Function CachedString89() As String
        Return Token("89")
    End Function
    Public Shared Function CachedString91() As String
        Return Token("91")
    End Function
    Public Shared Function CachedString92() As String
        Return Token("92")
    End Function
    Public Shared Function CachedString93() As String
        Return Token("93")
    End Function
    Public Shared Function CachedString94() As String
        Return Token("94")
    End Function
    Public Shared Function CachedString96() As String
        Return Token("96")
    End Function
    Public Shared Function CachedString97() As String
        Return Token("97")
    End Function
    Public Shared Function CachedString98() As String
        Return Token("98")
    End Function
    Public Shared Function CachedString99() As String
        Return Token("99")
    End Function
    Public Shared Function CachedString102() As String
        Return Token("102")
    End Function
    Public Shared Function CachedString106() As String
        Return Token("106")
    End Function
    Public Shared Function CachedString109() As String
        Return Token("109")
    End Function
    Public Shared Function CachedString111() As String
        Return Token("111")
    End Function
    Public Shared Function CachedString114() As String
        Return Token("114")
    End Function
    Public Shared Function CachedString124() As String
        Return Token("124")
    End Function
    Public Shared Function CachedString127() As String
        Return Token("127")
    End Function
    Public Shared Function CachedString129() As String
        Return Token("129")
    End Function
    Public Shared Function CachedString130() As String
        Return Token("130")
    End Function
    Public Shared Function CachedString132() As String
        Return Token("132")
    End Function
    Public Shared Function CachedString133() As String
        Return Token("133")
    End Function
    Public Shared Function CachedString134() As String
        Return Token("134")
    End Function
    Public Shared Function CachedString135() As String
        Return Token("135")
    End Function
    Public Shared Function CachedString136() As String
        Return Token("136")
    End Function
    Public Shared Function CachedString137() As String
        Return Token("137")
    End Function
    Public Shared Function CachedString138() As String
        Return Token("138")
    End Function
    Public Shared Function CachedString139() As String
        Return Token("139")
    End Function
    Public Shared Function CachedString141() As String
        Return Token("141")
    End Function
    Public Shared Function CachedString142() As String
        Return Token("142")
    End Function
    Public Shared Function CachedString143() As String
        Return Token("143")
    End Function
    Public Shared Function CachedString144() As String
        Return Token("144")
    End Function
    Public Shared Function CachedString145() As String
        Return Token("145")
    End Function
    Public Shared Function CachedString146() As String
        Return Token("146")
    End Function
    Public Shared Function CachedString147() As String
        Return Token("147")
    End Function
    Public Shared Function CachedString148() As String
        Return Token("148")
    End Function
    Public Shared Function CachedString149() As String
        Return Token("149")
    End Function
    Public Shared Function CachedString150() As String
        Return Token("150")
    End Function
    Public Shared Function CachedString151() As String
        Return Token("151")
    End Function
    Public Shared Function CachedString152() As String
        Return Token("152")
    End Function
    Public Shared Function CachedString153() As String
        Return Token("153")
    End Function
    Public Shared Function CachedString154() As String
        Return Token("154")
    End Function
    Public Shared Function CachedString155() As String
        Return Token("155")
    End Function
    Public Shared Function CachedString156() As String
        Return Token("156")
    End Function
    Public Shared Function CachedString179() As String
        Return Token("179")
    End Function
    Public Shared Function CachedString182() As String
        Return Token("182")
    End Function
    Public Shared Function CachedString183() As String
        Return Token("183")
    End Function
    Public Shared Function CachedString184() As String
        Return Token("184")
    End Function
    Public Shared Function CachedString187() As String
        Return Token("187")
    End Function
    Public Shared Function CachedString192() As String
        Return Token("192")
    End Function
    Public Shared Function CachedString193() As String
        Return Token("193")
    End Function
    Public Shared Function CachedString195() As String
        Return Token("195")
    End Function
    Public Shared Function CachedString196() As String
        Return Token("196")
    End Function
    Public Shared Function CachedString197() As String
        Return Token("197")
    End Function
    Public Shared Function CachedString198() As String
        Return Token("198")
    End Function
    Public Shared Function CachedString199() As String
        Return Token("199")
    End Function
    Public Shared Function CachedString200() As String
        Return Token("200")
    End Function
    Public Shared Function CachedString201() As String
        Return Token("201")
    End Function
    Public Shared Function CachedString202() As String
        Return Token("202")
    End Function
    Public Shared Function CachedString203() As String
        Return Token("203")
    End Function
    Public Shared Function CachedString204() As String
        Return Token("204")
    End Function
    Public Shared Function CachedString205() As String
        Return Token("205")
    End Function
    Public Shared Function CachedString206() As String
        Return Token("206")
    End Function
    Public Shared Function CachedString207() As String
        Return Token("207")
    End Function
    Public Shared Function CachedString208() As String
        Return Token("208")
    End Function
    Public Shared Function CachedString209() As String
        Return Token("209")
    End Function
    Public Shared Function CachedString222() As String
        Return Token("222")
    End Function
    Public Shared Function CachedString225() As String
        Return Token("225")
    End Function
    Public Shared Function CachedString226() As String
        Return Token("226")
    End Function
    Public Shared Function CachedString228() As String
        Return Token("228")
    End Function
    Public Shared Function CachedString229() As String
        Return Token("229")
    End Function
    Public Shared Function CachedString230() As String
        Return Token("230")
    End Function
    Public Shared Function CachedString231() As String
        Return Token("231")
    End Function
    Public Shared Function CachedString232() As String
        Return Token("232")
    End Function
    Public Shared Function CachedString233() As String
        Return Token("233")
    End Function
    Public Shared Function CachedString235() As String
        Return Token("235")
    End Function
    Public Shared Function CachedString236() As String
        Return Token("236")
    End Function
    Public Shared Function CachedString237() As String
        Return Token("237")
    End Function
    Public Shared Function CachedString239() As String
        Return Token("239")
    End Function
    Public Shared Function CachedString240() As String
        Return Token("240")
    End Function
    Public Shared Function CachedString241() As String
        Return Token("241")
    End Function
    Public Shared Function CachedString242() As String
        Return Token("242")
    End Function
    Public Shared Function CachedString244() As String
        Return Token("244")
    End Function
    Public Shared Function CachedString246() As String
        Return Token("246")
    End Function
    Public Shared Function CachedString248() As String
        Return Token("248")
    End Function
    Public Shared Function CachedString249() As String
        Return Token("249")
    End Function
    Public Shared Function CachedString250() As String
        Return Token("250")
    End Function
    Public Shared Function CachedString251() As String
        Return Token("251")
    End Function
    Public Shared Function CachedString252() As String
        Return Token("252")
    End Function
    Public Shared Function CachedString253() As String
        Return Token("253")
    End Function
    Public Shared Function CachedString254() As String
        Return Token("254")
    End Function
    Public Shared Function CachedString255() As String
        Return Token("255")
    End Function
    Public Shared Function CachedString256() As String
        Return Token("256")
    End Function
    Public Shared Function CachedString261() As String
        Return Token("261")
    End Function
    Public Shared Function CachedString262() As String
        Return Token("262")
    End Function
    Public Shared Function CachedString263() As String
        Return Token("263")
    End Function
    Public Shared Function CachedString264() As String
        Return Token("264")
    End Function
    Public Shared Function CachedString265() As String
        Return Token("265")
    End Function
    Public Shared Function CachedString267() As String
        Return Token("267")
    End Function
    Public Shared Function CachedString278() As String
        Return Token("278")
    End Function
    Public Shared Function CachedString279() As String
        Return Token("279")
    End Function
    Public Shared Function CachedString282() As String
        Return Token("282")
    End Function
    Public Shared Function CachedString283() As String
        Return Token("283")
    End Function
    Public Shared Function CachedString284() As String
        Return Token("284")
    End Function
    Public Shared Function CachedString285() As String
        Return Token("285")
    End Function
    Public Shared Function CachedString286() As String
        Return Token("286")
    End Function
    Public Shared Function CachedString287() As String
        Return Token("287")
    End Function
    Public Shared Function CachedString288() As String
        Return Token("288")
    End Function
    Public Shared Function CachedString289() As String
        Return Token("289")
    End Function
    Public Shared Function CachedString291() As String
        Return Token("291")
    End Function
    Public Shared Function CachedString298() As String
        Return Token("298")
    End Function
    Public Shared Function CachedString300() As String
        Return Token("300")
    End Function
    Public Shared Function CachedString301() As String
        Return Token("301")
    End Function
    Public Shared Function CachedString302() As String
        Return Token("302")
    End Function
    Public Shared Function CachedString305() As String
        Return Token("305")
    End Function
    Public Shared Function CachedString306() As String
        Return Token("306")
    End Function
    Public Shared Function CachedString307() As String
        Return Token("307")
    End Function
    Public Shared Function CachedString309() As String
        Return Token("309")
    End Function
    Public Shared Function CachedString310() As String
        Return Token("310")
    End Function
    Public Shared Function CachedString311() As String
        Return Token("311")
    End Function
    Public Shared Function CachedString312() As String
        Return Token("312")
    End Function
    Public Shared Function CachedString313() As String
        Return Token("313")
    End Function
    Public Shared Function CachedString314() As String
        Return Token("314")
    End Function
    Public Shared Function CachedString315() As String
        Return Token("315")
    End Function
    Public Shared Function CachedString316() As String
        Return Token("316")
    End Function
    Public Shared Function CachedString317() As String
        Return Token("317")
    End Function
    Public Shared Function CachedString318() As String
        Return Token("318")
    End Function
    Public Shared Function CachedString320() As String
        Return Token("320")
    End Function
    Public Shared Function CachedString322() As String
        Return Token("322")
    End Function
    Public Shared Function CachedString324() As String
        Return Token("324")
    End Function
    Public Shared Function CachedString325() As String
        Return Token("325")
    End Function
    Public Shared Function CachedString326() As String
        Return Token("326")
    End Function
    Public Shared Function CachedString327() As String
        Return Token("327")
    End Function
    Public Shared Function CachedString331() As String
        Return Token("331")
    End Function
    Public Shared Function CachedString332() As String
        Return Token("332")
    End Function
    Public Shared Function CachedString335() As String
        Return Token("335")
    End Function
    Public Shared Function CachedString336() As String
        Return Token("336")
    End Function
    Public Shared Function CachedString337() As String
        Return Token("337")
    End Function
    Public Shared Function CachedString341() As String
        Return Token("341")
    End Function
    Public Shared Function CachedString342() As String
        Return Token("342")
    End Function
    Public Shared Function CachedString343() As String
        Return Token("343")
    End Function
    Public Shared Function CachedString344() As String
        Return Token("344")
    End Function
    Public Shared Function CachedString346() As String
        Return Token("346")
    End Function
    Public Shared Function CachedString348() As String
        Return Token("348")
    End Function
    Public Shared Function CachedString349() As String
        Return Token("349")
    End Function
    Public Shared Function CachedString350() As String
        Return Token("350")
    End Function
    Public Shared Function CachedString351() As String
        Return Token("351")
    End Function
    Public Shared Function CachedString352() As String
        Return Token("352")
    End Function
    Public Shared Function CachedString359() As String
        Return Token("359")
    End Function
    Public Shared Function CachedString360() As String
        Return Token("360")
    End Function
    Public Shared Function CachedString361() As String
        Return Token("361")
    End Function
    Public Shared Function CachedString362() As String
        Return Token("362")
    End Function
    Public Shared Function CachedString367() As String
        Return Token("367")
    End Function
    Public Shared Function CachedString498() As String
        Return Token("498")
    End Function
    Public Shared Function CachedString566() As String
        Return Token("566")
    End Function
    Public Shared Function CachedString584() As String
        Return Token("584")
    End Function
    Public Shared Function CachedString585() As String
        Return Token("585")
    End Function
    Public Shared Function CachedString586() As String
        Return Token("586")
    End Function
    Public Shared Function CachedString587() As String
        Return Token("587")
    End Function
    Public Shared Function CachedString588() As String
        Return Token("588")
    End Function
    Public Shared Function CachedString589() As String
        Return Token("589")
    End Function
    Public Shared Function CachedString590() As String
        Return Token("590")
    End Function
    Public Shared Function CachedString591() As String
        Return Token("591")
    End Function
    Public Shared Function CachedString592() As String
        Return Token("592")
    End Function
    Public Shared Function CachedString593() As String
        Return Token("593")
    End Function
    Public Shared Function CachedString594() As String
        Return Token("594")
    End Function
    Public Shared Function CachedString595() As String
        Return Token("595")
    End Function
    Public Shared Function CachedString596() As String
        Return Token("596")
    End Function
    Public Shared Function CachedString597() As String
        Return Token("597")
    End Function
    Public Shared Function CachedString598() As String
        Return Token("598")
    End Function
    Public Shared Function CachedString599() As String
        Return Token("599")
    End Function
    Public Shared Function CachedString600() As String
        Return Token("600")
    End Function
    Public Shared Function CachedString601() As String
        Return Token("601")
    End Function
    Public Shared Function CachedString602() As String
        Return Token("602")
    End Function
    Public Shared Function CachedString603() As String
        Return Token("603")
    End Function
    Public Shared Function CachedString604() As String
        Return Token("604")
    End Function
    Public Shared Function CachedString605() As String
        Return Token("605")
    End Function
    Public Shared Function CachedString606() As String
        Return Token("606")
    End Function
    Public Shared Function CachedString607() As String
        Return Token("607")
    End Function
    Public Shared Function CachedString608() As String
        Return Token("608")
    End Function
    Public Shared Function CachedString609() As String
        Return Token("609")
    End Function
    Public Shared Function CachedString610() As String
        Return Token("610")
    End Function
    Public Shared Function CachedString611() As String
        Return Token("611")
    End Function
    Public Shared Function CachedString612() As String
        Return Token("612")
    End Function
    Public Shared Function CachedString613() As String
        Return Token("613")
    End Function
    Public Shared Function CachedString614() As String
        Return Token("614")
    End Function
    Public Shared Function CachedString616() As String
        Return Token("616")
    End Function
    Public Shared Function CachedString617() As String
        Return Token("617")
    End Function
    Public Shared Function CachedString618() As String
        Return Token("618")
    End Function
    Public Shared Function CachedString619() As String
        Return Token("619")
    End Function
    Public Shared Function CachedString620() As String
        Return Token("620")
    End Function
    Public Shared Function CachedString621() As String
        Return Token("621")
    End Function
    Public Shared Function CachedString622() As String
        Return Token("622")
    End Function
    Public Shared Function CachedString623() As String
        Return Token("623")
    End Function
    Public Shared Function CachedString624() As String
        Return Token("624")
    End Function
    Public Shared Function CachedString625() As String
        Return Token("625")
    End Function
    Public Shared Function CachedString626() As String
        Return Token("626")
    End Function
    Public Shared Function CachedString627() As String
        Return Token("627")
    End Function
    Public Shared Function CachedString628() As String
        Return Token("628")
    End Function
    Public Shared Function CachedString629() As String
        Return Token("629")
    End Function
    Public Shared Function CachedString630() As String
        Return Token("630")
    End Function
    Public Shared Function CachedString631() As String
        Return Token("631")
    End Function
    Public Shared Function CachedString632() As String
        Return Token("632")
    End Function
    Public Shared Function CachedString639() As String
        Return Token("639")
    End Function
    Public Shared Function CachedString698() As String
        Return Token("698")
    End Function
    Public Shared Function CachedString733() As String
        Return Token("733")
    End Function
    Public Shared Function CachedString734() As String
        Return Token("734")
    End Function
    Public Shared Function CachedString760() As String
        Return Token("760")
    End Function
    Public Shared Function CachedString778() As String
        Return Token("778")
    End Function
    Public Shared Function CachedString926() As String
        Return Token("926")
    End Function
    Public Shared Function CachedString1000() As String
        Return Token("1000")
    End Function
    Public Shared Function CachedString1001() As String
        Return Token("1001")
    End Function
    Public Shared Function CachedString1002() As String
        Return Token("1002")
    End Function
    Public Shared Function CachedString1003() As String
        Return Token("1003")
    End Function
    Public Shared Function CachedString1014() As String
        Return Token("1014")
    End Function
    Public Shared Function CachedString1041() As String
        Return Token("1041")
    End Function
    Public Shared Function CachedString3262() As String
        Return Token("3262")
    End Function
    Public Shared Function CachedString3263() As String
        Return Token("3263")
    End Function
    Public Shared Function CachedString3264() As String
        Return Token("3264")
    End Function
    Public Shared Function CachedString3265() As String
        Return Token("3265")
    End Function
    Public Shared Function CachedString3266() As String
        Return Token("3266")
    End Function
    Public Shared Function CachedString3267() As String
        Return Token("3267")
    End Function
    Public Shared Function CachedString3268() As String
        Return Token("3268")
    End Function
    Public Shared Function CachedString3269() As String
        Return Token("3269")
    End Function
    Public Shared Function CachedString3270() As String
        Return Token("3270")
    End Function
    Public Shared Function CachedString3271() As String
        Return Token("3271")
    End Function
    Public Shared Function CachedString3272() As String
        Return Token("3272")
    End Function
    Public Shared Function CachedString3273() As String
        Return Token("3273")
    End Function
    Public Shared Function CachedString3274() As String
        Return Token("3274")
    End Function
    Public Shared Function CachedString3275() As String
        Return Token("3275")
    End Function
    Public Shared Function CachedString3276() As String
        Return Token("3276")
    End Function
    Public Shared Function CachedString3418() As String
        Return Token("3418")
    End Function
    Public Shared Function CachedString3419() As String
        Return Token("3419")
    End Function
    Public Shared Function CachedString3420() As String
        Return Token("3420")
    End Function
    Public Shared Function CachedString3421() As String
        Return Token("3421")
    End Function
    Public Shared Function CachedString3422() As String
        Return Token("3422")
    End Function
    Public Shared Function CachedString3423() As String
        Return Token("3423")
    End Function
    Public Shared Function CachedString3424() As String
        Return Token("3424")
    End Function
    Public Shared Function CachedString3425() As String
        Return Token("3425")
    End Function
    Public Shared Function CachedString3426() As String
        Return Token("3426")
    End Function
    Public Shared Function CachedString3427() As String
        Return Token("3427")
    End Function
    Public Shared Function CachedString3428() As String
        Return Token("3428")
    End Function
    Public Shared Function CachedString3429() As String
        Return Token("3429")
    End Function
    Public Shared Function CachedString3430() As String
        Return Token("3430")
    End Function
    Public Shared Function CachedString3431() As String
        Return Token("3431")
    End Function
    Public Shared Function CachedString3432() As String
        Return Token("3432")
    End Function
    Public Shared Function CachedString3433() As String
        Return Token("3433")
    End Function
    Public Shared Function CachedString3434() As String
        Return Token("3434")
    End Function
    Public Shared Function CachedString3435() As String
        Return Token("3435")
    End Function
    Public Shared Function CachedString3436() As String
        Return Token("3436")
    End Function
    Public Shared Function CachedString3482() As String
        Return Token("3482")
    End Function
    Public Shared Function CachedString3483() As String
        Return Token("3483")
    End Function
    Public Shared Function CachedString3484() As String
        Return Token("3484")
    End Function
    Public Shared Function CachedString3485() As String
        Return Token("3485")
    End Function
    Public Shared Function CachedString3486() As String
        Return Token("3486")
    End Function
    Public Shared Function CachedString3487() As String
        Return Token("3487")
    End Function
    Public Shared Function CachedString3488() As String
        Return Token("3488")
    End Function
    Public Shared Function CachedString3489() As String
        Return Token("3489")
    End Function
    Public Shared Function CachedString3490() As String
        Return Token("3490")
    End Function
    Public Shared Function GetString1136() As String
        Return Token("1136")
    End Function
    Public Shared Function GetString1159() As String
        Return Token("1159")
    End Function
    Public Shared Function GetString1232() As String
        Return Token("1232")
    End Function
    Public Shared Function GetString1233() As String
        Return Token("1233")
    End Function
    Public Shared Function GetString1255() As String
        Return Token("1255")
    End Function
    Public Shared Function GetString1294() As String
        Return Token("1294")
    End Function
    Public Shared Function GetString1302() As String
        Return Token("1302")
    End Function
    Public Shared Function GetString1303() As String
        Return Token("1303")
    End Function
    Public Shared Function GetString1304() As String
        Return Token("1304")
    End Function
    Public Shared Function GetString1305() As String
        Return Token("1305")
    End Function
    Public Shared Function GetString1306() As String
        Return Token("1306")
    End Function
    Public Shared Function GetString1307() As String
        Return Token("1307")
    End Function
    Public Shared Function GetString1308() As String
        Return Token("1308")
    End Function
    Public Shared Function GetString1309() As String
        Return Token("1309")
    End Function
    Public Shared Function GetString1310() As String
        Return Token("1310")
    End Function
    Public Shared Function GetString1311() As String
        Return Token("1311")
    End Function
    Public Shared Function GetString1312() As String
        Return Token("1312")
    End Function
    Public Shared Function GetString1313() As String
        Return Token("1313")
    End Function
    Public Shared Function GetString1314() As String
        Return Token("1314")
    End Function
    Public Shared Function GetString1315() As String
        Return Token("1315")
    End Function
    Public Shared Function GetString1316() As String
        Return Token("1316")
    End Function
    Public Shared Function GetString1318() As String
        Return Token("1318")
    End Function
    Public Shared Function GetString1319() As String
        Return Token("1319")
    End Function
    Public Shared Function GetString1320() As String
        Return Token("1320")
    End Function
    Public Shared Function GetString1321() As String
        Return Token("1321")
    End Function
    Public Shared Function GetString1322() As String
        Return Token("1322")
    End Function
    Public Shared Function GetString1323() As String
        Return Token("1323")
    End Function
    Public Shared Function GetString1324() As String
        Return Token("1324")
    End Function
    Public Shared Function GetString1325() As String
        Return Token("1325")
    End Function
    Public Shared Function GetString1326() As String
        Return Token("1326")
    End Function
    Public Shared Function GetString1327() As String
        Return Token("1327")
    End Function
    Public Shared Function GetString1328() As String
        Return Token("1328")
    End Function
    Public Shared Function GetString1329() As String
        Return Token("1329")
    End Function
    Public Shared Function GetString1330() As String
        Return Token("1330")
    End Function
    Public Shared Function GetString1331() As String
        Return Token("1331")
    End Function
    Public Shared Function GetString1332() As String
        Return Token("1332")
    End Function
    Public Shared Function GetString1333() As String
        Return Token("1333")
    End Function
    Public Shared Function GetString1334() As String
        Return Token("1334")
    End Function
    Public Shared Function GetString1335() As String
        Return Token("1335")
    End Function
    Public Shared Function GetString1336() As String
        Return Token("1336")
    End Function
    Public Shared Function GetString1337() As String
        Return Token("1337")
    End Function
    Public Shared Function GetString1338() As String
        Return Token("1338")
    End Function
    Public Shared Function GetString1339() As String
        Return Token("1339")
    End Function
    Public Shared Function GetString1340() As String
        Return Token("1340")
    End Function
    Public Shared Function GetString1341() As String
        Return Token("1341")
    End Function
    Public Shared Function GetString1342() As String
        Return Token("1342")
    End Function
    Public Shared Function GetString1343() As String
        Return Token("1343")
    End Function
    Public Shared Function GetString1344() As String
        Return Token("1344")
    End Function
    Public Shared Function GetString1345() As String
        Return Token("1345")
    End Function
    Public Shared Function GetString1346() As String
        Return Token("1346")
    End Function
    Public Shared Function GetString1347() As String
        Return Token("1347")
    End Function
    Public Shared Function GetString1348() As String
        Return Token("1348")
    End Function
    Public Shared Function GetString1349() As String
        Return Token("1349")
    End Function
    Public Shared Function GetString1350() As String
        Return Token("1350")
    End Function
    Public Shared Function GetString1351() As String
        Return Token("1351")
    End Function
    Public Shared Function GetString1352() As String
        Return Token("1352")
    End Function
    Public Shared Function GetString1353() As String
        Return Token("1353")
    End Function
    Public Shared Function GetString1354() As String
        Return Token("1354")
    End Function
    Public Shared Function GetString1355() As String
        Return Token("1355")
    End Function
    Public Shared Function GetString1356() As String
        Return Token("1356")
    End Function
    Public Shared Function GetString1359() As String
        Return Token("1359")
    End Function
    Public Shared Function GetString1362() As String
        Return Token("1362")
    End Function
    Public Shared Function GetString1364() As String
        Return Token("1364")
    End Function
    Public Shared Function GetString1365() As String
        Return Token("1365")
    End Function
    Public Shared Function GetString1371() As String
        Return Token("1371")
    End Function
    Public Shared Function GetString1386() As String
        Return Token("1386")
    End Function
    Public Shared Function GetString1389() As String
        Return Token("1389")
    End Function
    Public Shared Function GetString1392() As String
        Return Token("1392")
    End Function
    Public Shared Function GetString1393() As String
        Return Token("1393")
    End Function
    Public Shared Function GetString1394() As String
        Return Token("1394")
    End Function
    Public Shared Function GetString1397() As String
        Return Token("1397")
    End Function
    Public Shared Function GetString1398() As String
        Return Token("1398")
    End Function
    Public Shared Function GetString1399() As String
        Return Token("1399")
    End Function
    Public Shared Function GetString1400() As String
        Return Token("1400")
    End Function
    Public Shared Function GetString1425() As String
        Return Token("1425")
    End Function
    Public Shared Function GetString1426() As String
        Return Token("1426")
    End Function
    Public Shared Function GetString1427() As String
        Return Token("1427")
    End Function
    Public Shared Function GetString1428() As String
        Return Token("1428")
    End Function
    Public Shared Function GetString1429() As String
        Return Token("1429")
    End Function
    Public Shared Function GetString1430() As String
        Return Token("1430")
    End Function
    Public Shared Function GetString1431() As String
        Return Token("1431")
    End Function
    Public Shared Function GetString1432() As String
        Return Token("1432")
    End Function
    Public Shared Function GetString1433() As String
        Return Token("1433")
    End Function
    Public Shared Function GetString1434() As String
        Return Token("1434")
    End Function
    Public Shared Function GetString1435() As String
        Return Token("1435")
    End Function
    Public Shared Function GetString1436() As String
        Return Token("1436")
    End Function
    Public Shared Function GetString1437() As String
        Return Token("1437")
    End Function
    Public Shared Function GetString1438() As String
        Return Token("1438")
    End Function
    Public Shared Function GetString1439() As String
        Return Token("1439")
    End Function
    Public Shared Function GetString1440() As String
        Return Token("1440")
    End Function
    Public Shared Function GetString1441() As String
        Return Token("1441")
    End Function
    Public Shared Function GetString1443() As String
        Return Token("1443")
    End Function
    Public Shared Function GetString1444() As String
        Return Token("1444")
    End Function
    Public Shared Function GetString1445() As String
        Return Token("1445")
    End Function
    Public Shared Function GetString1446() As String
        Return Token("1446")
    End Function
    Public Shared Function GetString1447() As String
        Return Token("1447")
    End Function
    Public Shared Function GetString1448() As String
        Return Token("1448")
    End Function
    Public Shared Function GetString1449() As String
        Return Token("1449")
    End Function
    Public Shared Function GetString1450() As String
        Return Token("1450")
    End Function
    Public Shared Function GetString1451() As String
        Return Token("1451")
    End Function
    Public Shared Function GetString1452() As String
        Return Token("1452")
    End Function
    Public Shared Function GetString1453() As String
        Return Token("1453")
    End Function
    Public Shared Function GetString1454() As String
        Return Token("1454")
    End Function
    Public Shared Function GetString1455() As String
        Return Token("1455")
    End Function
    Public Shared Function GetString1456() As String
        Return Token("1456")
    End Function
    Public Shared Function GetString1457() As String
        Return Token("1457")
    End Function
    Public Shared Function GetString1458() As String
        Return Token("1458")
    End Function
    Public Shared Function GetString1459() As String
        Return Token("1459")
    End Function
    Public Shared Function GetString1460() As String
        Return Token("1460")
    End Function
    Public Shared Function GetString1461() As String
        Return Token("1461")
    End Function
    Public Shared Function GetString1462() As String
        Return Token("1462")
    End Function
    Public Shared Function GetString1463() As String
        Return Token("1463")
    End Function
    Public Shared Function GetString1464() As String
        Return Token("1464")
    End Function
    Public Shared Function GetString1465() As String
        Return Token("1465")
    End Function
    Public Shared Function GetString1466() As String
        Return Token("1466")
    End Function
    Public Shared Function GetString1467() As String
        Return Token("1467")
    End Function
    Public Shared Function GetString1468() As String
        Return Token("1468")
    End Function
    Public Shared Function GetString1469() As String
        Return Token("1469")
    End Function
    Public Shared Function GetString2533() As String
        Return Token("2533")
    End Function
    Public Shared Function GetString2534() As String
        Return Token("2534")
    End Function
    Public Shared Function GetString2535() As String
        Return Token("2535")
    End Function
    Public Shared Function GetString2536() As String
        Return Token("2536")
    End Function
    Public Shared Function GetString2537() As String
        Return Token("2537")
    End Function
    Public Shared Function GetString2538() As String
        Return Token("2538")
    End Function
    Public Shared Function GetString2539() As String
        Return Token("2539")
    End Function
    Public Shared Function GetString2540() As String
        Return Token("2540")
    End Function
    Public Shared Function GetString2541() As String
        Return Token("2541")
    End Function
    Public Shared Function GetString2542() As String
        Return Token("2542")
    End Function
    Public Shared Function GetString2543() As String
        Return Token("2543")
    End Function
    Public Shared Function GetString2544() As String
        Return Token("2544")
    End Function
    Public Shared Function GetString2545() As String
        Return Token("2545")
    End Function
    Public Shared Function GetString2546() As String
        Return Token("2546")
    End Function
    Public Shared Function GetString2547() As String
        Return Token("2547")
    End Function
    Public Shared Function GetString2548() As String
        Return Token("2548")
    End Function
    Public Shared Function GetString2549() As String
        Return Token("2549")
    End Function
    Public Shared Function GetString2550() As String
        Return Token("2550")
    End Function
    Public Shared Function GetString2551() As String
        Return Token("2551")
    End Function
    Public Shared Function GetString2552() As String
        Return Token("2552")
    End Function
    Public Shared Function GetString2553() As String
        Return Token("2553")
    End Function
    Public Shared Function GetString2554() As String
        Return Token("2554")
    End Function
    Public Shared Function GetString2555() As String
        Return Token("2555")
    End Function
    Public Shared Function GetString2556() As String
        Return Token("2556")
    End Function
    Public Shared Function GetString2557() As String
        Return Token("2557")
    End Function
    Public Shared Function GetString2558() As String
        Return Token("2558")
    End Function
    Public Shared Function GetString2559() As String
        Return Token("2559")
    End Function
    Public Shared Function GetString2560() As String
        Return Token("2560")
    End Function
    Public Shared Function GetString2561() As String
        Return Token("2561")
    End Function
    Public Shared Function GetString2562() As String
        Return Token("2562")
    End Function
    Public Shared Function GetString2563() As String
        Return Token("2563")
    End Function
    Public Shared Function GetString2564() As String
        Return Token("2564")
    End Function
    Public Shared Function GetString2565() As String
        Return Token("2565")
    End Function
    Public Shared Function GetString2566() As String
        Return Token("2566")
    End Function
    Public Shared Function GetString2567() As String
        Return Token("2567")
    End Function
    Public Shared Function GetString2568() As String
        Return Token("2568")
    End Function
    Public Shared Function GetString2569() As String
        Return Token("2569")
    End Function
    Public Shared Function GetString2570() As String
        Return Token("2570")
    End Function
    Public Shared Function GetString2571() As String
        Return Token("2571")
    End Function
    Public Shared Function GetString2583() As String
        Return Token("2583")
    End Function
    Public Shared Function GetString2586() As String
        Return Token("2586")
    End Function
    Public Shared Function GetString2626() As String
        Return Token("2626")
    End Function
    Public Shared Function GetString2627() As String
        Return Token("2627")
    End Function
    Public Shared Function GetString2628() As String
        Return Token("2628")
    End Function
    Public Shared Function GetString2629() As String
        Return Token("2629")
    End Function
    Public Shared Function GetString2630() As String
        Return Token("2630")
    End Function
    Public Shared Function GetString2631() As String
        Return Token("2631")
    End Function
    Public Shared Function GetString2632() As String
        Return Token("2632")
    End Function
    Public Shared Function GetString2633() As String
        Return Token("2633")
    End Function
    Public Shared Function GetString2634() As String
        Return Token("2634")
    End Function
    Public Shared Function GetString2635() As String
        Return Token("2635")
    End Function
    Public Shared Function GetString2636() As String
        Return Token("2636")
    End Function
    Public Shared Function GetString2637() As String
        Return Token("2637")
    End Function
    Public Shared Function GetString2638() As String
        Return Token("2638")
    End Function
    Public Shared Function GetString2639() As String
        Return Token("2639")
    End Function
    Public Shared Function GetString2640() As String
        Return Token("2640")
    End Function
    Public Shared Function GetString2641() As String
        Return Token("2641")
    End Function
    Public Shared Function GetString2642() As String
        Return Token("2642")
    End Function
    Public Shared Function GetString2643() As String
        Return Token("2643")
    End Function
    Public Shared Function GetString2644() As String
        Return Token("2644")
    End Function
    Public Shared Function GetString2645() As String
        Return Token("2645")
    End Function
    Public Shared Function GetString2646() As String
        Return Token("2646")
    End Function
    Public Shared Function GetString2647() As String
        Return Token("2647")
    End Function
    Public Shared Function GetString2799() As String
        Return Token("2799")
    End Function
    Public Shared Function GetString2800() As String
        Return Token("2800")
    End Function
    Public Shared Function GetString2801() As String
        Return Token("2801")
    End Function
    Public Shared Function GetString2802() As String
        Return Token("2802")
    End Function
    Public Shared Function GetString2803() As String
        Return Token("2803")
    End Function
    Public Shared Function GetString2804() As String
        Return Token("2804")
    End Function
    Public Shared Function GetString2805() As String
        Return Token("2805")
    End Function
    Public Shared Function GetString2806() As String
        Return Token("2806")
    End Function
    Public Shared Function GetString2807() As String
        Return Token("2807")
    End Function
    Public Shared Function GetString2808() As String
        Return Token("2808")
    End Function
    Public Shared Function GetString2809() As String
        Return Token("2809")
    End Function
    Public Shared Function GetString2810() As String
        Return Token("2810")
    End Function
    Public Shared Function GetString2811() As String
        Return Token("2811")
    End Function
    Public Shared Function GetString2812() As String
        Return Token("2812")
    End Function
    Public Shared Function GetString2872() As String
        Return Token("2872")
    End Function
    Public Shared Function GetString2897() As String
        Return Token("2897")
    End Function
    Public Shared Function GetString2898() As String
        Return Token("2898")
    End Function
    Public Shared Function GetString2922() As String
        Return Token("2922")
    End Function
    Public Shared Function GetString2948() As String
        Return Token("2948")
    End Function
    Public Shared Function GetString3445() As String
        Return Token("3445")
    End Function
    Public Shared Function GetString3446() As String
        Return Token("3446")
    End Function
    Public Shared Function GetString3447() As String
        Return Token("3447")
    End Function
    Public Shared Function GetString3448() As String
        Return Token("3448")
    End Function
    Public Shared Function GetString3449() As String
        Return Token("3449")
    End Function
    Public Shared Function GetString3450() As String
        Return Token("3450")
    End Function
    Public Shared Function GetString3451() As String
        Return Token("3451")
    End Function
    Public Shared Function GetString3452() As String
        Return Token("3452")
    End Function
    Public Shared Function GetString3453() As String
        Return Token("3453")
    End Function
    Public Shared Function GetString3454() As String
        Return Token("3454")
    End Function
    Public Shared Function GetString3455() As String
        Return Token("3455")
    End Function
    Public Shared Function GetString3456() As String
        Return Token("3456")
    End Function
    Public Shared Function GetString3457() As String
        Return Token("3457")
    End Function
    Public Shared Function GetString3458() As String
        Return Token("3458")
    End Function
    Public Shared Function GetString3459() As String
        Return Token("3459")
    End Function
    Public Shared Function GetString3460() As String
        Return Token("3460")
    End Function
    Public Shared Function GetString3461() As String
        Return Token("3461")
    End Function
    Public Shared Function GetString3462() As String
        Return Token("3462")
    End Function
    Public Shared Function GetString3463() As String
        Return Token("3463")
    End Function
    Public Shared Function GetString3464() As String
        Return Token("3464")
    End Function
    Public Shared Function GetString3465() As String
        Return Token("3465")
    End Function
    Public Shared Function GetString3466() As String
        Return Token("3466")
    End Function
    Public Shared Function GetString3467() As String
        Return Token("3467")
    End Function
    Public Shared Function GetString3468() As String
        Return Token("3468")
    End Function
    Public Shared Function GetString3469() As String
        Return Token("3469")
    End Function
    Public Shared Function GetString3470() As String
        Return Token("3470")
    End Function
    Public Shared Function GetString3471() As String
        Return Token("3471")
    End Function
    Public Shared Function GetString3472() As String
        Return Token("3472")
    End Function
    Public Shared Function GetString3473() As String
        Return Token("3473")
    End Function
    Public Shared Function GetString3474() As String
        Return Token("3474")
    End Function
    Public Shared Function GetString3475() As String
        Return Token("3475")
    End Function
    Public Shared Function GetString3476() As String
        Return Token("3476")
    End Function
    Public Shared Function GetString3477() As String
        Return Token("3477")
    End Function
    Public Shared Function GetString3478() As String
        Return Token("3478")
    End Function
    Public Shared Function GetString3479() As String
        Return Token("3479")
    End Function
    Public Shared Function GetString3480() As String
        Return Token("3480")
    End Function
    Public Shared Function GetString3481() As String
        Return Token("3481")
    End Function
    Public Shared Function GetText1838() As String
        Return Token("1838")
    End Function
    Public Shared Function GetText1884() As String
        Return Token("1884")
    End Function
    Public Shared Function GetText1885() As String
        Return Token("1885")
    End Function
    Public Shared Function GetText1943() As String
        Return Token("1943")
    End Function
    Public Shared Function LazyString1485() As String
        Return Token("1485")
    End Function
    Public Shared Function LazyString1515() As String
        Return Token("1515")
    End Function
    Public Shared Function LazyString1517() As String
        Return Token("1517")
    End Function
    Public Shared Function LazyString1518() As String
        Return Token("1518")
    End Function
    Public Shared Function LazyString1519() As String
        Return Token("1519")
    End Function
    Public Shared Function LazyString1520() As String
        Return Token("1520")
    End Function
    Public Shared Function LazyString1525() As String
        Return Token("1525")
    End Function
    Public Shared Function LazyString1526() As String
        Return Token("1526")
    End Function
    Public Shared Function LazyString1527() As String
        Return Token("1527")
    End Function
    Public Shared Function LazyString1528() As String
        Return Token("1528")
    End Function
    Public Shared Function LazyString1529() As String
        Return Token("1529")
    End Function
    Public Shared Function LazyString1531() As String
        Return Token("1531")
    End Function
    Public Shared Function LazyString1532() As String
        Return Token("1532")
    End Function
    Public Shared Function LazyString1533() As String
        Return Token("1533")
    End Function
    Public Shared Function LazyString1534() As String
        Return Token("1534")
    End Function
    Public Shared Function LazyString1535() As String
        Return Token("1535")
    End Function
    Public Shared Function LazyString1536() As String
        Return Token("1536")
    End Function
    Public Shared Function LazyString1538() As String
        Return Token("1538")
    End Function
    Public Shared Function LazyString1539() As String
        Return Token("1539")
    End Function
    Public Shared Function LazyString1540() As String
        Return Token("1540")
    End Function
    Public Shared Function LazyString1541() As String
        Return Token("1541")
    End Function
    Public Shared Function LazyString1542() As String
        Return Token("1542")
    End Function
    Public Shared Function LazyString1543() As String
        Return Token("1543")
    End Function
    Public Shared Function LazyString1544() As String
        Return Token("1544")
    End Function
    Public Shared Function LazyString1545() As String
        Return Token("1545")
    End Function
    Public Shared Function LazyString1546() As String
        Return Token("1546")
    End Function
    Public Shared Function LazyString1547() As String
        Return Token("1547")
    End Function
    Public Shared Function LazyString1548() As String
        Return Token("1548")
    End Function
    Public Shared Function LazyString1549() As String
        Return Token("1549")
    End Function
    Public Shared Function LazyString1550() As String
        Return Token("1550")
    End Function
    Public Shared Function LazyString1551() As String
        Return Token("1551")
    End Function
    Public Shared Function LazyString1552() As String
        Return Token("1552")
    End Function
    Public Shared Function LazyString1553() As String
        Return Token("1553")
    End Function
    Public Shared Function LazyString1554() As String
        Return Token("1554")
    End Function
    Public Shared Function LazyString1555() As String
        Return Token("1555")
    End Function
    Public Shared Function LazyString1556() As String
        Return Token("1556")
    End Function
    Public Shared Function LazyString1557() As String
        Return Token("1557")
    End Function
    Public Shared Function LazyString1558() As String
        Return Token("1558")
    End Function
    Public Shared Function LazyString1559() As String
        Return Token("1559")
    End Function
    Public Shared Function LazyString1560() As String
        Return Token("1560")
    End Function
    Public Shared Function LazyString1561() As String
        Return Token("1561")
    End Function
    Public Shared Function LazyString1562() As String
        Return Token("1562")
    End Function
    Public Shared Function LazyString1563() As String
        Return Token("1563")
    End Function
    Public Shared Function LazyString1564() As String
        Return Token("1564")
    End Function
    Public Shared Function LazyString1565() As String
        Return Token("1565")
    End Function
    Public Shared Function LazyString1566() As String
        Return Token("1566")
    End Function
    Public Shared Function LazyString1567() As String
        Return Token("1567")
    End Function
    Public Shared Function LazyString1568() As String
        Return Token("1568")
    End Function
    Public Shared Function LazyString1569() As String
        Return Token("1569")
    End Function
    Public Shared Function LazyString1570() As String
        Return Token("1570")
    End Function
    Public Shared Function LazyString1571() As String
        Return Token("1571")
    End Function
    Public Shared Function LazyString1572() As String
        Return Token("1572")
    End Function
    Public Shared Function LazyString1573() As String
        Return Token("1573")
    End Function
    Public Shared Function LazyString1580() As String
        Return Token("1580")
    End Function
    Public Shared Function LazyString1581() As String
        Return Token("1581")
    End Function
    Public Shared Function LazyString1582() As String
        Return Token("1582")
    End Function
    Public Shared Function LazyString1584() As String
        Return Token("1584")
    End Function
    Public Shared Function LazyString1585() As String
        Return Token("1585")
    End Function
    Public Shared Function LazyString1586() As String
        Return Token("1586")
    End Function
    Public Shared Function LazyString1587() As String
        Return Token("1587")
    End Function
    Public Shared Function LazyString1588() As String
        Return Token("1588")
    End Function
    Public Shared Function LazyString1619() As String
        Return Token("1619")
    End Function
    Public Shared Function LazyString1658() As String
        Return Token("1658")
    End Function
    Public Shared Function LazyString1672() As String
        Return Token("1672")
    End Function
    Public Shared Function LazyString1673() As String
        Return Token("1673")
    End Function
    Public Shared Function LazyString1674() As String
        Return Token("1674")
    End Function
    Public Shared Function LazyString1675() As String
        Return Token("1675")
    End Function
    Public Shared Function LazyString1676() As String
        Return Token("1676")
    End Function
    Public Shared Function LazyString1677() As String
        Return Token("1677")
    End Function
    Public Shared Function LazyString1678() As String
        Return Token("1678")
    End Function
    Public Shared Function LazyString1679() As String
        Return Token("1679")
    End Function
    Public Shared Function LazyString1680() As String
        Return Token("1680")
    End Function
    Public Shared Function LazyString1682() As String
        Return Token("1682")
    End Function
    Public Shared Function LazyString1683() As String
        Return Token("1683")
    End Function
    Public Shared Function LazyString1684() As String
        Return Token("1684")
    End Function
    Public Shared Function LazyString1685() As String
        Return Token("1685")
    End Function
    Public Shared Function LazyString1686() As String
        Return Token("1686")
    End Function
    Public Shared Function LazyString1687() As String
        Return Token("1687")
    End Function
    Public Shared Function LazyString1688() As String
        Return Token("1688")
    End Function
    Public Shared Function LazyString1689() As String
        Return Token("1689")
    End Function
    Public Shared Function LazyString1690() As String
        Return Token("1690")
    End Function
    Public Shared Function LazyString1691() As String
        Return Token("1691")
    End Function
    Public Shared Function LazyString1692() As String
        Return Token("1692")
    End Function
    Public Shared Function LazyString1693() As String
        Return Token("1693")
    End Function
    Public Shared Function LazyString1694() As String
        Return Token("1694")
    End Function
    Public Shared Function LazyString1695() As String
        Return Token("1695")
    End Function
    Public Shared Function LazyString1696() As String
        Return Token("1696")
    End Function
    Public Shared Function LazyString1697() As String
        Return Token("1697")
    End Function
    Public Shared Function LazyString1698() As String
        Return Token("1698")
    End Function
    Public Shared Function LazyString1699() As String
        Return Token("1699")
    End Function
    Public Shared Function LazyString1700() As String
        Return Token("1700")
    End Function
    Public Shared Function LazyString1701() As String
        Return Token("1701")
    End Function
    Public Shared Function LazyString1702() As String
        Return Token("1702")
    End Function
    Public Shared Function LazyString1703() As String
        Return Token("1703")
    End Function
    Public Shared Function LazyString1704() As String
        Return Token("1704")
    End Function
    Public Shared Function LazyString1705() As String
        Return Token("1705")
    End Function
    Public Shared Function LazyString1706() As String
        Return Token("1706")
    End Function
    Public Shared Function LazyString1707() As String
        Return Token("1707")
    End Function
    Public Shared Function LazyString1708() As String
        Return Token("1708")
    End Function
    Public Shared Function LazyString1709() As String
        Return Token("1709")
    End Function
    Public Shared Function LazyString1710() As String
        Return Token("1710")
    End Function
    Public Shared Function LazyString1711() As String
        Return Token("1711")
    End Function
    Public Shared Function LazyString1712() As String
        Return Token("1712")
    End Function
    Public Shared Function LazyString1713() As String
        Return Token("1713")
    End Function
    Public Shared Function LazyString1714() As String
        Return Token("1714")
    End Function
    Public Shared Function LazyString1715() As String
        Return Token("1715")
    End Function
    Public Shared Function LazyString1716() As String
        Return Token("1716")
    End Function
    Public Shared Function LazyString1717() As String
        Return Token("1717")
    End Function
    Public Shared Function LazyString1718() As String
        Return Token("1718")
    End Function
    Public Shared Function LazyString1719() As String
        Return Token("1719")
    End Function
    Public Shared Function LazyString1720() As String
        Return Token("1720")
    End Function
    Public Shared Function LazyString1721() As String
        Return Token("1721")
    End Function
    Public Shared Function LazyString1722() As String
        Return Token("1722")
    End Function
    Public Shared Function LazyString1723() As String
        Return Token("1723")
    End Function
    Public Shared Function LazyString1724() As String
        Return Token("1724")
    End Function
    Public Shared Function LazyString1785() As String
        Return Token("1785")
    End Function
    Public Shared Function LazyString1786() As String
        Return Token("1786")
    End Function
    Public Shared Function LazyString1787() As String
        Return Token("1787")
    End Function
    Public Shared Function LazyString1811() As String
        Return Token("1811")
    End Function
    Public Shared Function LazyString1812() As String
        Return Token("1812")
    End Function
    Public Shared Function LazyString1813() As String
        Return Token("1813")
    End Function
    Public Shared Function LazyString1814() As String
        Return Token("1814")
    End Function
    Public Shared Function LazyString1815() As String
        Return Token("1815")
    End Function
    Public Shared Function LazyString3552() As String
        Return Token("3552")
    End Function
    Public Shared Function LazyString3553() As String
        Return Token("3553")
    End Function
    Public Shared Function LazyString3554() As String
        Return Token("3554")
    End Function
    Public Shared Function LazyString3555() As String
        Return Token("3555")
    End Function
    Public Shared Function LazyString3556() As String
        Return Token("3556")
    End Function
    Public Shared Function LazyString3557() As String
        Return Token("3557")
    End Function
    Public Shared Function LazyString3558() As String
        Return Token("3558")
    End Function
    Public Shared Function LazyString3559() As String
        Return Token("3559")
    End Function
    Public Shared Function LazyString3560() As String
        Return Token("3560")
    End Function
    Public Shared Function LazyString3561() As String
        Return Token("3561")
    End Function
    Public Shared Function LazyString3562() As String
        Return Token("3562")
    End Function
    Public Shared Function LazyString3563() As String
        Return Token("3563")
    End Function
    Public Shared Function LazyString3564() As String
        Return Token("3564")
    End Function
    Public Shared Function LazyString3565() As String
        Return Token("3565")
    End Function
    Public Shared Function LazyString3566() As String
        Return Token("3566")
    End Function
    Public Shared Function LazyString3567() As String
        Return Token("3567")
    End Function
    Public Shared Function LazyString3568() As String
        Return Token("3568")
    End Function
    Public Shared Function LazyString3569() As String
        Return Token("3569")
    End Function
    Public Shared Function LocalizedString2273() As String
        Return Token("2273")
    End Function
    Public Shared Function LocalizedString2274() As String
        Return Token("2274")
    End Function
    Public Shared Function LocalizedString2330() As String
        Return Token("2330")
    End Function
    Public Shared Function LocalizedString2367() As String
        Return Token("2367")
    End Function
    Public Shared Function LocalizedString2391() As String
        Return Token("2391")
    End Function
    Public Shared Function LocalizedString2392() As String
        Return Token("2392")
    End Function
    Public Shared Function LocalizedString2435() As String
        Return Token("2435")
    End Function
    Public Shared Function LocalizedString2442() As String
        Return Token("2442")
    End Function
    Public Shared Function LocalizedString2450() As String
        Return Token("2450")
    End Function
    Public Shared Function LocalizedString2456() As String
        Return Token("2456")
    End Function
    Public Shared Function LocalizedString2511() As String
        Return Token("2511")
    End Function
    Public Shared Function LocalizedString2512() As String
        Return Token("2512")
    End Function
    Public Shared Function LocalizedString2513() As String
        Return Token("2513")
    End Function
    Public Shared Function LocalizedString2514() As String
        Return Token("2514")
    End Function
    Public Shared Function LocalizedString2515() As String
        Return Token("2515")
    End Function
    Public Shared Function LocalizedString2516() As String
        Return Token("2516")
    End Function
    Public Shared Function LocalizedString2517() As String
        Return Token("2517")
    End Function
    Public Shared Function LocalizedString2518() As String
        Return Token("2518")
    End Function
    Public Shared Function LocalizedString2519() As String
        Return Token("2519")
    End Function
    Public Shared Function LocalizedString2520() As String
        Return Token("2520")
    End Function
    Public Shared Function LocalizedString2521() As String
        Return Token("2521")
    End Function
    Public Shared Function LocalizedString2522() As String
        Return Token("2522")
    End Function
    Public Shared Function LocalizedString2523() As String
        Return Token("2523")
    End Function
    Public Shared Function LocalizedString2524() As String
        Return Token("2524")
    End Function
    Public Shared Function LocalizedString2525() As String
        Return Token("2525")
    End Function
    Public Shared Function LocalizedString2526() As String
        Return Token("2526")
    End Function
    Public Shared Function LocalizedString2527() As String
        Return Token("2527")
    End Function
    Public Shared Function LocalizedString2528() As String
        Return Token("2528")
    End Function
    Public Shared Function LocalizedString2529() As String
        Return Token("2529")
    End Function
    Public Shared Function LocalizedString2530() As String
        Return Token("2530")
    End Function
    Public Shared Function LocalizedString2531() As String
        Return Token("2531")
    End Function
    Public Shared Function LocalizedString2532() As String
        Return Token("2532")
    End Function
    Public Shared Function DeleteCompanionFileErrorPrefix() As String
        Return Token("DeleteCompanionFileErrorPrefix")
    End Function
    Public Shared Function DeleteInvalidRecordErrorPrefix() As String
        Return Token("DeleteInvalidRecordErrorPrefix")
    End Function
    Public Shared Function DeletedCompanionFilePrefix() As String
        Return Token("DeletedCompanionFilePrefix")
    End Function
    Public Shared Function DeletedInvalidRecordPrefix() As String
        Return Token("DeletedInvalidRecordPrefix")
    End Function
    Public Shared Function DisplayNameEmptyText() As String
        Return Token("DisplayNameEmptyText")
    End Function
    Public Shared Function DisplayNameLabel() As String
        Return Token("DisplayNameLabel")
    End Function
    Public Shared Function DisplayNameQuotedLabel() As String
        Return Token("DisplayNameQuotedLabel")
    End Function
    Public Shared Function ExpiresLabel() As String
        Return Token("ExpiresLabel")
    End Function
    Public Shared Function IpAddressEmptyText() As String
        Return Token("IpAddressEmptyText")
    End Function
    Public Shared Function IpAddressLabel() As String
        Return Token("IpAddressLabel")
    End Function
    Public Shared Function MacAddressEmptyText() As String
        Return Token("MacAddressEmptyText")
    End Function
    Public Shared Function MacAddressLabel() As String
        Return Token("MacAddressLabel")
    End Function
    Public Shared Function MegacoPrefix() As String
        Return Token("MegacoPrefix")
    End Function
    Public Shared Function NewSoftwareAlarmKey() As String
        Return Token("NewSoftwareAlarmKey")
    End Function
    Public Shared Function NewSoftwareAlarmPrefix() As String
        Return Token("NewSoftwareAlarmPrefix")
    End Function
    Public Shared Function NewSoftwareAlarmSuffix() As String
        Return Token("NewSoftwareAlarmSuffix")
    End Function
    Public Shared Function PendingCountErrorPrefix() As String
        Return Token("PendingCountErrorPrefix")
    End Function
    Public Shared Function PendingThreadErrorPrefix() As String
        Return Token("PendingThreadErrorPrefix")
    End Function
    Public Shared Function PendingThreadName() As String
        Return Token("PendingThreadName")
    End Function
    Public Shared Function PendingThreadStartedMessage() As String
        Return Token("PendingThreadStartedMessage")
    End Function
    Public Shared Function PendingThreadStoppedMessage() As String
        Return Token("PendingThreadStoppedMessage")
    End Function
    Public Shared Function PhoneEmptyText() As String
        Return Token("PhoneEmptyText")
    End Function
    Public Shared Function PhoneLabel() As String
        Return Token("PhoneLabel")
    End Function
    Public Shared Function PingThreadErrorPrefix() As String
        Return Token("PingThreadErrorPrefix")
    End Function
    Public Shared Function PingThreadName() As String
        Return Token("PingThreadName")
    End Function
    Public Shared Function PingThreadStartedMessage() As String
        Return Token("PingThreadStartedMessage")
    End Function
    Public Shared Function PingThreadStoppedMessage() As String
        Return Token("PingThreadStoppedMessage")
    End Function
    Public Shared Function ProcessPendingErrorPrefix() As String
        Return Token("ProcessPendingErrorPrefix")
    End Function
    Public Shared Function SoftwareCheckThreadErrorPrefix() As String
        Return Token("SoftwareCheckThreadErrorPrefix")
    End Function
    Public Shared Function SoftwareCheckThreadName() As String
        Return Token("SoftwareCheckThreadName")
    End Function
    Public Shared Function SoftwareCheckThreadStartedMessage() As String
        Return Token("SoftwareCheckThreadStartedMessage")
    End Function
    Public Shared Function SoftwareCheckThreadStoppedMessage() As String
        Return Token("SoftwareCheckThreadStoppedMessage")
    End Function
    Public Shared Function StartErrorPrefix() As String
        Return Token("StartErrorPrefix")
    End Function
    Public Shared Function StopErrorPrefix() As String
        Return Token("StopErrorPrefix")
    End Function
    Public Shared Function StopRequestedMessage() As String
        Return Token("StopRequestedMessage")
    End Function
    Public Shared Function ToStringErrorText() As String
        Return Token("ToStringErrorText")
    End Function
    Public Shared Function UploadAlarmKey() As String
        Return Token("UploadAlarmKey")
    End Function
    Public Shared Function UploadFailedAlarmPrefix() As String
        Return Token("UploadFailedAlarmPrefix")
    End Function
    Public Shared Function UploadThreadErrorPrefix() As String
        Return Token("UploadThreadErrorPrefix")
    End Function
    Public Shared Function UploadThreadStartedMessage() As String
        Return Token("UploadThreadStartedMessage")
    End Function
    Public Shared Function UploadThreadStoppedMessage() As String
        Return Token("UploadThreadStoppedMessage")
    End Function
    Public Shared Function UploadTimeErrorPrefix() As String
        Return Token("UploadTimeErrorPrefix")
    End Function
    Public Shared Function UserAgentEmptyText() As String
        Return Token("UserAgentEmptyText")
    End Function
    Public Shared Function UserAgentLabel() As String
        Return Token("UserAgentLabel")
    End Function
    Public Shared Function UserAgentQuotedLabel() As String
        Return Token("UserAgentQuotedLabel")
    End Function
End Class

Namespace Resources
    ' The same table under a second name.
    Friend Class StringTable
        Inherits Global.App.Text.StringTable
    End Class
End Namespace
End Namespace
