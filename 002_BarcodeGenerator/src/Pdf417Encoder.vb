Imports System.Numerics
Imports System.Text

''' <summary>
''' Encodes text as a PDF417 symbol. Printable ASCII runs use text compaction, long digit runs
''' numeric compaction and everything else byte compaction of the UTF-8 bytes. The error
''' correction level follows the data size, and the column count is chosen so the symbol fills
''' the canvas as fully as possible. Each row is repeated three times, because every renderer
''' draws square modules and PDF417 rows are three modules high.
''' </summary>
Friend Class Pdf417Encoder
    Implements IBarcodeEncoder

    ''' <summary>
    ''' Each codeword row is drawn as three identical matrix rows. ChooseSize and BuildMatrix both
    ''' use this value, so the height they plan for and the height they draw stay the same.
    ''' </summary>
    Private Const RowHeight As Integer = 3
    ''' <summary>
    ''' The cap on data codewords plus check codewords together. Encode compares against it only
    ''' after the error correction count is known.
    ''' </summary>
    Private Const MaxCodewords As Integer = 928
    ''' <summary>
    ''' Latches to text compaction, and is also the pad codeword that Encode appends until the grid
    ''' is full.
    ''' </summary>
    Private Const TextLatch As Integer = 900
    Private Const ByteLatch As Integer = 901
    Private Const NumericLatch As Integer = 902
    ''' <summary>
    ''' Used instead of 901 when the byte segment length is an exact multiple of 6, as CompactBytes
    ''' decides.
    ''' </summary>
    Private Const ByteLatchSix As Integer = 924
    ''' <summary>
    ''' Followed by a character set number. Encode writes 927, 26 straight after the length
    ''' descriptor slot, before any compacted data.
    ''' </summary>
    Private Const EciCharset As Integer = 927
    ''' <summary>
    ''' ECI 26 names UTF-8, so a reader turns the byte-compacted bytes back into the same text.
    ''' </summary>
    Private Const EciUtf8 As Integer = 26
    ''' <summary>
    ''' 17 modules for start and 18 for stop. Together with two 17-module row indicators they make
    ''' the fixed 69 modules added to 17 per data column in ChooseSize and BuildMatrix.
    ''' </summary>
    Private Const StartPattern As String = "11111111010101000"
    Private Const StopPattern As String = "111111101000101001"
    ''' <summary>
    ''' Text compaction sub-mode tables: a character's value is its index. Mixed index 25 is the
    ''' punctuation latch, so that table stops at "^"; space is 26 in the alpha, lower and mixed
    ''' sub-modes.
    ''' </summary>
    Private Const MixedChars As String = "0123456789&" & vbCr & vbTab & ",:#-.$/+%*=^"
    ''' <summary>
    ''' The punctuation sub-mode table, with indices 0 to 28. In that sub-mode, value 29 is the
    ''' latch back to alpha (see CompactText). LF appears only here. Every character TextRun admits
    ''' appears in at least one of the alpha, lower, mixed or punctuation tables.
    ''' </summary>
    Private Const PunctChars As String = ";<>@[\]_`~!" & vbCr & vbTab & ",:" & vbLf & "-.$/""|*()?{}'"
    ''' <summary>
    ''' Sub-mode identifiers, local to one CompactText call. Each text segment starts again in
    ''' alpha.
    ''' </summary>
    Private Const SubAlpha As Integer = 0
    Private Const SubLower As Integer = 1
    Private Const SubMixed As Integer = 2
    Private Const SubPunct As Integer = 3

    ''' <summary>
    ''' The symbol characters of the three clusters (0, 3 and 6) from the PDF417 standard, 929 per
    ''' cluster in codeword order. Each is five hex digits holding 17 modules, bar first, most
    ''' significant bit leftmost.
    ''' </summary>
    Private Shared ReadOnly ClusterData() As String = {
        "1d5c01eaf01f57c1d4e01ea781f53e1a8c01d4701a860150401a830150201adc01d6f01eb7c1ace01d6781eb3e158c01ac70",
        "1586015dc01aef01d77c15ce01ae781d73e15c701ae3c15ef01af7c15e781af3e15f7c1f5fa1d2e01e9781f4be1a4c01d270",
        "1e93c1a4601d238148401a4301d21c148201a418148101a6e01d3781e9be14cc01a6701d33c14c601a6381d31e14c301a61c",
        "14ee01a7781d3be14e701a73c14e381a71e14f781a7be14f3c14f1e1a2c01d1701e8bc1a2601d1381e89e144401a2301d11c",
        "144201a2181441014408146c01a3701d1bc146601a3381d19e146301a31c146181460c147701a3bc147381a39e1471c147bc",
        "1a1601d0b81e85e142401a1301d09c142201a1181d08e142101a10c142081a106143601a1b81d0de143301a19c143181a18e",
        "1430c143061a1de1438e141401a0b01d05c141201a0981d04e141101a08c141081a08614104141b0141981418c140a01d02e",
        "1a04c1a046140821cae01e5781f2be194c01ca701e53c194601ca381e51e128401943012820196e01cb781e5be12cc019670",
        "1cb3c12c601963812c3012c1812ee0197781cbbe12e701973c12e3812e1c12f78197be12f3c12fbe1dac01ed701f6bc1da60",
        "1ed381f69e1b4401da301ed1c1b4201da181ed0e1b4101da0c192c01c9701e4bc1b6c0192601c9381e49e1b6601db381ed9e",
        "16c4012420192181c90e16c201b61816c10126c0193701c9bc16ec012660193381c99e16e601b7381db9e16e301261816e18",
        "12770193bc16f70127381939e16f381b79e16f1c127bc16fbc1279e16f9e1d9601ecb81f65e1b2401d9301ec9c1b2201d918",
        "1ec8e1b2101d90c1b2081b204191601c8b81e45e1b360191301c89c16640122201d99c1c88e16620122101910c166101b30c",
        "191061220412360191b81c8de16760123301919c167301b39c1918e167181230c12306123b8191de167b81239c1679c1238e",
        "1678e167de1b1401d8b01ec5c1b1201d8981ec4e1b1101d88c1b1081d8861b1041b10212140190b01c85c163401212019098",
        "1c84e163201b1981d8ce163101210819086163081b18616304121b0190dc163b012198190ce163981b1ce1638c1218616386",
        "163dc163ce1b0a01d8581ec2e1b0901d84c1b0881d8461b0841b082120a0190581c82e161a0120901904c161901b0cc19046",
        "16188120841618412082120d8161d8161cc161c61d82c1d8261b0421902c12048160c8160c4160c218ac01c5701e2bc18a60",
        "1c5381144018a301c51c1142018a181141011408116c018b701c5bc1166018b381c59e1163018b1c116181160c1177018bbc",
        "1173818b9e1171c117bc1179e1cd601e6b81f35e19a401cd301e69c19a201cd181e68e19a101cd0c19a081cd06189601c4b8",
        "1e25e19b60189301c49c13640112201cd9c1c48e1362019b181890c13610112081360811360189b81c4de13760113301cdde",
        "1373019b9c1898e137181130c1370c113b8189de137b81139c1379c1138e113de137de1dd401eeb01f75c1dd201ee981f74e",
        "1dd101ee8c1dd081ee861dd04199401ccb01e65c1bb40199201eedc1e64e1bb201dd981eece1bb10199081cc861bb081dd86",
        "1990211140188b01c45c1334011120188981c44e1774013320199981ccce177201bb981ddce1888617710133081998617708",
        "11102111b0188dc133b011198188ce177b013398199ce177981bbce1118613386111dc133dc111ce177dc133ce1dca01ee58",
        "1f72e1dc901ee4c1dc881ee461dc841dc82198a01cc581e62e1b9a0198901ee6e1b9901dccc1cc461b988198841b98419882",
        "1b982110a0188581c42e131a0110901884c173a013190198cc18846173901b9cc1108417388131841108213182110d81886e",
        "131d8110cc173d8131cc110c6173cc131c6110ee173ee1dc501ee2c1dc481ee261dc441dc42198501cc2c1b8d0198481cc26",
        "1b8c81dc661b8c4198421b8c2110501882c130d01104818826171d0130c819866171c81b8e611042171c4130c2171c2130ec",
        "171ec171e61ee161dc221cc1619824198221102813068170e811022130621856010a401853010a20185181c28e10a101850c",
        "10a081850610b60185b81c2de10b301859c10b181858e10b0c10b0610bb8185de10b9c10b8e10bde18d401c6b01e35c18d20",
        "1c69818d101c68c18d081c68618d0410940184b01c25c11b40109201c6dc1c24e11b2018d981c6ce11b10109081848611b08",
        "18d8610902109b0184dc11bb010998184ce11b9818dce11b8c10986109dc11bdc109ce11bce1cea01e7581f3ae1ce901e74c",
        "1ce881e7461ce841ce8218ca01c65819da018c901c64c19d901cecc1c64619d8818c8419d8418c8219d82108a018458119a0",
        "108901c66e13ba01199018ccc1844613b9019dcc1088413b88119841088211982108d81846e119d8108cc13bd8119cc108c6",
        "13bcc119c6108ee119ee13bee1ef501f7ac1ef481f7a61ef441ef421ce501e72c1ded01ef6c1e7261dec81ef661dec41ce42",
        "1dec218c501c62c19cd018c481c6261bdd019cc81ce661bdc81dee618c421bdc419cc21bdc2108501842c118d01084818426",
        "139d0118c818c6617bd0139c819ce61084217bc81bde6118c217bc41086c118ec10866139ec118e617bec139e617be61ef28",
        "1f7961ef241ef221ce281e7161de681ef361de641ce221de6218c281c61619c6818c241bce819c6418c221bce419c621bce2",
        "10828184161186818c36138e81186410822179e8138e411862179e4138e2179e211876179f61ef121de341de3219c341bc74",
        "1bc721183413874178f4178f2105401052018298105101050810504105b0105981058c10586105dc105ce186a0186901c34c",
        "186881c3461868418682104a01825810da0186d81824c10d90186cc10d88186c610d841048210d82104d81826e10dd8186ee",
        "10dcc104c610dc6104ee10dee1c7501c7481c7441c7421865018ed01c76c1c32618ec81c76618ec41864218ec21045010cd0",
        "104481822611dd010cc81044411dc810cc41044211dc410cc21046c10cec1046611dec10ce611de61e7a81e7a41e7a21c728",
        "1cf681e7b61cf641c7221cf62186281c31618e681c73619ee818e641862219ee418e6219ee2104281821610c681863611ce8",
        "10c641042213de811ce410c6213de411ce21043610c7611cf613df61f7d41f7d21e7941efb41e7921efb21c7141cf341c712",
        "1df741cf321df721861418e341861219e7418e321bef4",
        "1f5601fab81ea401f5301fa9c1ea201f5181fa8e1ea101f50c1ea081f5061ea041eb601f5b81fade1d6401eb301f59c1d620",
        "1eb181f58e1d6101eb0c1d6081eb061d6041d7601ebb81f5de1ae401d7301eb9c1ae201d7181eb8e1ae101d70c1ae081d706",
        "1ae041af601d7b81ebde15e401af301d79c15e201af181d78e15e101af0c15e081af0615f601afb81d7de15f301af9c15f18",
        "1af8e15f0c15fb81afde15f9c15f8e1e9401f4b01fa5c1e9201f4981fa4e1e9101f48c1e9081f4861e9041e9021d3401e9b0",
        "1f4dc1d3201e9981f4ce1d3101e98c1d3081e9861d3041d3021a7401d3b01e9dc1a7201d3981e9ce1a7101d38c1a7081d386",
        "1a7041a70214f401a7b01d3dc14f201a7981d3ce14f101a78c14f081a78614f0414fb01a7dc14f981a7ce14f8c14f8614fdc",
        "14fce1e8a01f4581fa2e1e8901f44c1e8881f4461e8841e8821d1a01e8d81f46e1d1901e8cc1d1881e8c61d1841d1821a3a0",
        "1d1d81e8ee1a3901d1cc1a3881d1c61a3841a382147a01a3d81d1ee147901a3cc147881a3c61478414782147d81a3ee147cc",
        "147c6147ee1e8501f42c1e8481f4261e8441e8421d0d01e86c1d0c81e8661d0c41d0c21a1d01d0ec1a1c81d0e61a1c41a1c2",
        "143d01a1ec143c81a1e6143c4143c2143ec143e61e8281f4161e8241e8221d0681e8361d0641d0621a0e81d0761a0e41a0e2",
        "141e81a0f6141e4141e21e8141e8121d0341d0321a0741a0721e5401f2b01f95c1e5201f2981f94e1e5101f28c1e5081f286",
        "1e5041e5021cb401e5b01f2dc1cb201e5981f2ce1cb101e58c1cb081e5861cb041cb02197401cbb01e5dc197201cb981e5ce",
        "197101cb8c197081cb86197041970212f40197b01cbdc12f20197981cbce12f101978c12f081978612f0412fb0197dc12f98",
        "197ce12f8c12f8612fdc12fce1f6a01fb5816bf01f6901fb4c169f81f6881fb46168fc1f6841f6821e4a01f2581f92e1eda0",
        "1e4901fb6e1ed901f6cc1f2461ed881e4841ed841e4821ed821c9a01e4d81f26e1dba01c9901e4cc1db901edcc1e4c61db88",
        "1c9841db841c9821db82193a01c9d81e4ee1b7a0193901c9cc1b7901dbcc1c9c61b788193841b784193821b782127a0193d8",
        "1c9ee16fa012790193cc16f901b7cc193c616f881278416f8412782127d8193ee16fd8127cc16fcc127c616fc6127ee1f650",
        "1fb2c165f81f6481fb26164fc1f6441647e1f6421e4501f22c1ecd01e4481f2261ecc81f6661ecc41e4421ecc21c8d01e46c",
        "1d9d01c8c81e4661d9c81ece61d9c41c8c21d9c2191d01c8ec1b3d0191c81c8e61b3c81d9e61b3c4191c21b3c2123d0191ec",
        "167d0123c8191e6167c81b3e6167c4123c2167c2123ec167ec123e6167e61f6281fb16162fc1f6241627e1f6221e4281f216",
        "1ec681f6361ec641e4221ec621c8681e4361d8e81c8641d8e41c8621d8e2190e81c8761b1e81d8f61b1e4190e21b1e2121e8",
        "190f6163e8121e4163e4121e2163e2121f6163f61f6141617e1f6121e4141ec341e4121ec321c8341d8741c8321d87219074",
        "1b0f4190721b0f2120f4161f4120f2161f21f60a1e40a1ec1a1c81a1d83a1903a1b07a1e2a01f1581f8ae1e2901f14c1e288",
        "1f1461e2841e2821c5a01e2d81f16e1c5901e2cc1c5881e2c61c5841c58218ba01c5d81e2ee18b901c5cc18b881c5c618b84",
        "18b82117a018bd81c5ee1179018bcc1178818bc61178411782117d818bee117cc117c6117ee1f3501f9ac135f81f3481f9a6",
        "134fc1f3441347e1f3421e2501f12c1e6d01e2481f1261e6c81f3661e6c41e2421e6c21c4d01e26c1cdd01c4c81e2661cdc8",
        "1e6e61cdc41c4c21cdc2189d01c4ec19bd0189c81c4e619bc81cde619bc4189c219bc2113d0189ec137d0113c8189e6137c8",
        "19be6137c4113c2137c2113ec137ec113e6137e61fba8175f01bafc1fba4174f81ba7e1fba21747c1743e1f3281f996132fc",
        "1f7681fbb6176fc1327e1f7641f3221767e1f7621e2281f1161e6681e2241eee81f7761e2221eee41e6621eee21c4681e236",
        "1cce81c4641dde81cce41c4621dde41cce21dde2188e81c476199e8188e41bbe8199e4188e21bbe4199e21bbe2111e8188f6",
        "133e8111e4177e8133e4111e2177e4133e2177e2111f6133f61fb94172f81b97e1fb921727c1723e1f3141317e1f7341f312",
        "1737e1f7321e2141e6341e2121ee741e6321ee721c4341cc741c4321dcf41cc721dcf218874198f4188721b9f4198f21b9f2",
        "110f4131f4110f2173f4131f2173f21fb8a1717c1713e1f30a1f71a1e20a1e61a1ee3a1c41a1cc3a1dc7a1883a1987a1b8fa",
        "1107a130fa171fa170be1e1501f0ac1e1481f0a61e1441e1421c2d01e16c1c2c81e1661c2c41c2c2185d01c2ec185c81c2e6",
        "185c4185c210bd0185ec10bc8185e610bc410bc210bec10be61f1a81f8d611afc1f1a411a7e1f1a21e1281f0961e3681e124",
        "1e3641e1221e3621c2681e1361c6e81c2641c6e41c2621c6e2184e81c27618de8184e418de4184e218de2109e8184f611be8",
        "109e411be4109e211be2109f611bf61f9d413af819d7e1f9d213a7c13a3e1f1941197e1f3b41f19213b7e1f3b21e1141e334",
        "1e1121e7741e3321e7721c2341c6741c2321cef41c6721cef21847418cf41847219df418cf219df2108f4119f4108f213bf4",
        "119f213bf217af01bd7c17a781bd3e17a3c17a1e1f9ca1397c1fbda17b7c1393e17b3e1f18a1f39a1f7ba1e10a1e31a1e73a",
        "1ef7a1c21a1c63a1ce7a1defa1843a18c7a19cfa1bdfa1087a118fa139fa179781bcbe1793c1791e138be179be178bc1789e",
        "1785e1e0a81e0a41e0a21c1681e0b61c1641c162182e81c176182e4182e2105e8182f6105e4105e2105f61f0d410d7e1f0d2",
        "1e0941e1b41e0921e1b21c1341c3741c1321c37218274186f418272186f2104f410df4104f210df21f8ea11d7c11d3e1f0ca",
        "1f1da1e08a1e19a1e3ba1c11a1c33a1c77a1823a1867a18efa1047a10cfa11dfa13d7819ebe13d3c13d1e11cbe13dbe17d70",
        "1bebc17d381be9e17d1c17d0e13cbc17dbc13c9e17d9e17cb81be5e17c9c17c8e13c5e17cde17c5c17c4e17c2e1c0b41c0b2",
        "1817418172102f4102f21e0da1c09a1c1ba1813a1837a1027a106fa10ebe11ebc11e9e13eb819f5e13e9c13e8e11e5e13ede",
        "17eb01bf5c17e981bf4e17e8c17e8613e5c17edc13e4e17ece17e581bf2e17e4c17e4613e2e17e6e17e2c17e2610f5e11f5c",
        "11f4e13f5819fae13f4c13f4611f2e13f6e13f2c13f26",
        "1abe01d5f8153c01a9f01d4fc151e01a8f81d47e150f01a87c150781fad015be01adf81fac8159f01acfc1fac4158f81ac7e",
        "1fac21587c1f5d01faec15df81f5c81fae615cfc1f5c415c7e1f5c21ebd01f5ec1ebc81f5e61ebc41ebc21d7d01ebec1d7c8",
        "1ebe61d7c41d7c21afd01d7ec1afc81d7e61afc414bc01a5f01d2fc149e01a4f81d27e148f01a47c148781a43e1483c1fa68",
        "14df01a6fc1fa6414cf81a67e1fa6214c7c14c3e1f4e81fa7614efc1f4e414e7e1f4e21e9e81f4f61e9e41e9e21d3e81e9f6",
        "1d3e41d3e21a7e81d3f61a7e41a7e2145e01a2f81d17e144f01a27c144781a23e1443c1441e1fa34146f81a37e1fa321467c",
        "1463e1f4741477e1f4721e8f41e8f21d1f41d1f21a3f41a3f2142f01a17c142781a13e1423c1421e1fa1a1437c1433e1f43a",
        "1e87a1d0fa141781a0be1413c1411e141be140bc1409e12bc0195f01cafc129e0194f81ca7e128f01947c128781943e1283c",
        "1f96812df0196fc1f96412cf81967e1f96212c7c12c3e1f2e81f97612efc1f2e412e7e1f2e21e5e81f2f61e5e41e5e21cbe8",
        "1e5f61cbe41cbe2197e81cbf6197e4197e21b5e01daf81ed7e169c01b4f01da7c168e01b4781da3e168701b43c168381b41e",
        "1681c125e0192f81c97e16de0124f01927c16cf01b67c1923e16c781243c16c3c1241e16c1e1f934126f81937e1fb741f932",
        "16ef81267c1fb7216e7c1263e16e3e1f2741277e1f6f41f27216f7e1f6f21e4f41edf41e4f21edf21c9f41dbf41c9f21dbf2",
        "193f4193f2165c01b2f01d97c164e01b2781d93e164701b23c164381b21e1641c1640e122f01917c166f0122781913e16678",
        "1b33e1663c1221e1661e1f91a1237c1fb3a1677c1233e1673e1f23a1f67a1e47a1ecfa1c8fa1d9fa191fa162e01b1781d8be",
        "162701b13c162381b11e1621c1620e12178190be163781213c1633c1211e1631e121be163be161701b0bc161381b09e1611c",
        "1610e120bc161bc1209e1619e160b81b05e1609c1608e1205e160de1605c1604e115e018af81c57e114f018a7c1147818a3e",
        "1143c1141e1f8b4116f818b7e1f8b21167c1163e1f1741177e1f1721e2f41e2f21c5f41c5f218bf418bf2135c019af01cd7c",
        "134e019a781cd3e1347019a3c1343819a1e1341c1340e112f01897c136f0112781893e1367819b3e1363c1121e1361e1f89a",
        "1137c1f9ba1377c1133e1373e1f13a1f37a1e27a1e6fa1c4fa1cdfa189fa1bae01dd781eebe174c01ba701dd3c174601ba38",
        "1dd1e174301ba1c174181ba0e1740c132e0199781ccbe176e0132701993c176701bb3c1991e176381321c1761c1320e1760e",
        "11178188be133781113c177781333c1111e1773c1331e1771e111be133be177be172c01b9701dcbc172601b9381dc9e17230",
        "1b91c172181b90e1720c1720613170198bc17370131381989e173381b99e1731c1310e1730e110bc131bc1109e173bc1319e",
        "1739e171601b8b81dc5e171301b89c171181b88e1710c17106130b81985e171b81309c1719c1308e1718e1105e130de171de",
        "170b01b85c170981b84e1708c170861305c170dc1304e170ce170581b82e1704c170461302e1706e1702c1702610af01857c",
        "10a781853e10a3c10a1e10b7c10b3e1f0ba1e17a1c2fa185fa11ae018d781c6be11a7018d3c11a3818d1e11a1c11a0e10978",
        "184be11b781093c11b3c1091e11b1e109be11bbe13ac019d701cebc13a6019d381ce9e13a3019d1c13a1819d0e13a0c13a06",
        "1197018cbc13b701193818c9e13b381191c13b1c1190e13b0e108bc119bc1089e13bbc1199e13b9e1bd601deb81ef5e17a40",
        "1bd301de9c17a201bd181de8e17a101bd0c17a081bd0617a041396019cb81ce5e17b601393019c9c17b301bd9c19c8e17b18",
        "1390c17b0c1390617b06118b818c5e139b81189c17bb81399c1188e17b9c1398e17b8e1085e118de139de17bde179401bcb0",
        "1de5c179201bc981de4e179101bc8c179081bc861790417902138b019c5c179b01389819c4e179981bcce1798c1388617986",
        "1185c138dc1184e179dc138ce179ce178a01bc581de2e178901bc4c178881bc4617884178821385819c2e178d81384c178cc",
        "13846178c61182e1386e178ee178501bc2c178481bc2617844178421382c1786c1382617866178281bc16178241782213816",
        "1783610578182be1053c1051e105be10d70186bc10d381869e10d1c10d0e104bc10dbc1049e10d9e11d6018eb81c75e11d30",
        "18e9c11d1818e8e11d0c11d0610cb81865e11db810c9c11d9c10c8e11d8e1045e10cde11dde13d4019eb01cf5c13d2019e98",
        "1cf4e13d1019e8c13d0819e8613d0413d0211cb018e5c13db011c9818e4e13d9819ece13d8c11c8613d8610c5c11cdc10c4e",
        "13ddc11cce13dce1bea01df581efae1be901df4c1be881df461be841be8213ca019e581cf2e17da013c9019e4c17d901becc",
        "19e4617d8813c8417d8413c8217d8211c5818e2e13cd811c4c17dd813ccc11c4617dcc13cc617dc610c2e11c6e13cee17dee",
        "1be501df2c1be481df261be441be4213c5019e2c17cd013c4819e2617cc81be6617cc413c4217cc211c2c13c6c11c2617cec",
        "13c6617ce61be281df161be241be2213c2819e1617c6813c2417c6413c2217c6211c1613c3617c761be141be1213c1417c34",
        "13c1217c32102bc1029e106b81835e1069c1068e1025e106de10eb01875c10e981874e10e8c10e861065c10edc1064e10ece",
        "11ea018f581c7ae11e9018f4c11e8818f4611e8411e8210e581872e11ed818f6e11ecc10e4611ec61062e10e6e11eee19f50",
        "1cfac19f481cfa619f4419f4211e5018f2c13ed019f6c18f2613ec811e4413ec411e4213ec210e2c11e6c10e2613eec11e66",
        "13ee61dfa81efd61dfa41dfa219f281cf961bf6819f241bf6419f221bf6211e2818f1613e6811e2417ee813e6411e2217ee4",
        "13e6217ee210e1611e3613e7617ef61df941df9219f141bf3419f121bf3211e1413e3411e1217e7413e3217e721df8a19f0a",
        "1bf1a11e0a13e1a17e3a1035c1034e10758183ae1074c107461032e1076e10f50187ac10f48187a610f4410f421072c10f6c",
        "1072610f6618fa81c7d618fa418fa210f281879611f6818fb611f6410f2211f621071610f3611f761cfd41cfd218f9419fb4",
        "18f9219fb210f1411f3410f1213f7411f3213f721cfca18f8a19f9a10f0a11f1a13f3a103ac103a6107a8183d6107a4107a2",
        "10396107b6187d4187d21079410fb41079210fb21c7ea"}

    ''' <summary>
    ''' ClusterData is declared above this field, so it is already set when LoadClusters runs during
    ''' shared initialisation. Swapping the two declarations would hand LoadClusters a Nothing
    ''' array. The result is indexed as (table 0 to 2)(codeword 0 to 928).
    ''' </summary>
    Private Shared ReadOnly Clusters()() As Integer = LoadClusters()

    ''' <summary>
    ''' Payload text becomes UTF-8 bytes, then a descriptor slot, optional ECI and compacted
    ''' codewords. From the data size it sets the error level, then the grid size, padding, the
    ''' final descriptor, the check codewords and finally the bit matrix.
    ''' </summary>
    Public Function Encode(value As String, options As BarcodeOptions) As BarcodeResult Implements IBarcodeEncoder.Encode
        ' Only Nothing and "" are refused. Unlike the Code 128 and Code 39 encoders, a value made
        ' only of spaces is encoded.
        If String.IsNullOrEmpty(value) Then Throw New ArgumentException("PDF417 value is required.", NameOf(value))

        Dim warnings As New List(Of String)()
        ' The payload may differ from the value, for example a Base64 form. HumanText keeps the
        ' value as typed, while EncodedText and the bytes come from the payload.
        Dim payload As String = PreparePayload(value, options, warnings)
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(payload)

        ' The first codeword, the symbol length descriptor, is filled in once padding is known.
        Dim data As New List(Of Integer) From {0}
        ' In UTF-8 every character above U+007F takes two or more bytes, so the counts differ only
        ' for non-ASCII payloads. For example, "é" is 1 character but 2 bytes, so that payload
        ' gets the ECI 26 prefix.
        If bytes.Length <> payload.Length Then
            data.Add(EciCharset)
            data.Add(EciUtf8)
        End If
        ' Compact appends after the descriptor slot and any ECI pair, so index 0 stays reserved
        ' for the length.
        Compact(bytes, data)

        ' Recommended minimum levels for the data size; level e adds 2^(e+1) check codewords.
        Dim ecLevel As Integer
        ' The count includes the descriptor slot and any ECI pair. For example, 41 codewords fall
        ' in the second band and get level 3.
        If data.Count <= 40 Then
            ecLevel = 2
        ElseIf data.Count <= 160 Then
            ecLevel = 3
        ElseIf data.Count <= 320 Then
            ecLevel = 4
        Else
            ecLevel = 5
        End If
        ' This is 2^(ecLevel + 1): level 2 gives 8 check codewords, level 3 gives 16, level 5
        ' gives 64.
        Dim ecCount As Integer = 2 << ecLevel
        ' At level 5, for example, at most 928 − 64 = 864 data codewords fit, descriptor and ECI
        ' included.
        If data.Count + ecCount > MaxCodewords Then
            Throw New ArgumentException($"PDF417 data length of {data.Count} codewords exceeds the symbol capacity; at most {MaxCodewords - ecCount} fit with {ecCount} error correction codewords.")
        End If

        Dim columns As Integer
        Dim rows As Integer
        ' At most 928 codewords can arrive here, and 30 columns then need at most 31 rows. So
        ' ChooseSize always finds a size and always assigns both ByRef values.
        ChooseSize(data.Count + ecCount, options, columns, rows)

        ' Pad codewords (900) fill the grid; the length descriptor counts them but not the check
        ' codewords.
        While data.Count + ecCount < columns * rows
            ' For example, 20 data codewords plus 8 check codewords in a grid of 3 columns by 10
            ' rows leaves 2 cells, so two 900s are added.
            data.Add(TextLatch)
        End While
        ' The descriptor counts itself, the ECI pair, the data and the pads. In the example above
        ' it becomes 22. It must be set before ErrorCorrection, because the check codewords cover
        ' it.
        data(0) = data.Count

        Dim codewords As New List(Of Integer)(data)
        ' Data first, then check codewords. The list length now equals columns × rows, which
        ' BuildMatrix reads in row-major order.
        codewords.AddRange(ErrorCorrection(data, ecCount))

        Return New BarcodeResult() With {
            .Kind = BarcodeContentKind.Matrix2D,
            .Type = BarcodeType.Pdf417,
            .Matrix = BuildMatrix(codewords, rows, columns, ecLevel),
            .HumanText = value,
            .EncodedText = payload,
            .Warnings = warnings
        }
    End Function

    ''' <summary>
    ''' Chooses the text that will be turned into UTF-8 bytes. Only the Base64 mode changes the
    ''' text; Reject and the remaining modes return the value unchanged or throw.
    ''' </summary>
    Private Shared Function PreparePayload(value As String, options As BarcodeOptions, warnings As IList(Of String)) As String
        Select Case options.UnicodeMode
            Case UnicodeEncodingMode.Utf8Base64
                ' The prefix comes from the options, and TextNormalizer may add warnings to the
                ' shared list.
                Return TextNormalizer.ToUtf8Base64Payload(value, options.UnicodePayloadPrefix, warnings, "PDF417")
            Case UnicodeEncodingMode.Reject
                ' Any text that TextNormalizer does not find within 0 to &H7F stops encoding here,
                ' so no ECI marker is ever produced in this mode.
                If Not TextNormalizer.IsAsciiRange(value, 0, &H7F) Then
                    Throw New ArgumentException("PDF417 UnicodeMode.Reject cannot encode non-ASCII characters.")
                End If
                Return value
            Case Else
                ' Non-ASCII text is kept and only warned about. Encode then sees more bytes than
                ' characters and adds the ECI pair.
                If Not TextNormalizer.IsAsciiRange(value, 0, &H7F) Then
                    warnings.Add("PDF417 payload was encoded as UTF-8 bytes with an ECI 26 marker. Verify scanner character-set settings before production use.")
                End If
                Return value
        End Select
    End Function

    ''' <summary>
    ''' Splits the bytes into segments: 13 or more digits go to numeric compaction, 5 or more
    ''' text characters (or a text tail) to text compaction, the rest to byte compaction. The
    ''' symbol starts in text compaction, so a leading text segment needs no latch.
    ''' </summary>
    Private Shared Sub Compact(bytes As Byte(), codewords As List(Of Integer))
        ' A symbol begins in text compaction. So 900 is written only when text follows a numeric
        ' or byte segment, and never before a leading text segment.
        Dim inText As Boolean = True
        Dim position As Integer = 0
        While position < bytes.Length
            Dim digits As Integer = DigitRun(bytes, position)
            ' Numeric compaction packs 44 digits into 15 codewords. Shorter digit runs stay in
            ' text compaction, where the mixed sub-mode takes two digits per codeword.
            If digits >= 13 Then
                codewords.Add(NumericLatch)
                CompactNumeric(bytes, position, digits, codewords)
                inText = False
                position += digits
                Continue While
            End If

            Dim textLength As Integer = TextRun(bytes, position)
            ' A text run shorter than 5 is taken as text only when it reaches the end of the
            ' input; otherwise it joins a byte segment.
            If textLength >= 5 OrElse (textLength > 0 AndAlso position + textLength = bytes.Length) Then
                If Not inText Then codewords.Add(TextLatch)
                CompactText(bytes, position, textLength, codewords)
                inText = True
                position += textLength
                Continue While
            End If

            ' Starting one past the current position guarantees progress. The segment then grows
            ' until a 13-digit run or a 5-character text run could start, so a short text tail
            ' after non-text bytes stays in the byte segment.
            Dim endPosition As Integer = position + 1
            While endPosition < bytes.Length AndAlso DigitRun(bytes, endPosition) < 13 AndAlso TextRun(bytes, endPosition) < 5
                endPosition += 1
            End While
            CompactBytes(bytes, position, endPosition - position, codewords)
            inText = False
            position = endPosition
        End While
    End Sub

    Private Shared Function DigitRun(bytes As Byte(), start As Integer) As Integer
        Dim count As Integer = 0
        ' Only the ASCII digit bytes 48 to 57 count; the run ends at the array end.
        While start + count < bytes.Length AndAlso bytes(start + count) >= 48 AndAlso bytes(start + count) <= 57
            count += 1
        End While
        Return count
    End Function

    ''' <summary>
    ''' Printable ASCII, CR, LF and tab, stopping where a numeric segment would begin.
    ''' </summary>
    Private Shared Function TextRun(bytes As Byte(), start As Integer) As Integer
        Dim count As Integer = 0
        While start + count < bytes.Length
            Dim b As Byte = bytes(start + count)
            ' Tab, LF and CR are the only control bytes allowed, and any byte of 127 or more ends
            ' the run, so UTF-8 multi-byte sequences never reach CompactText.
            If Not ((b >= 32 AndAlso b <= 126) OrElse b = 9 OrElse b = 10 OrElse b = 13) Then Exit While
            ' A run of 13 or more digits is left for numeric compaction. For example, "ABC"
            ' followed by 13 digits gives a text run of 3.
            If DigitRun(bytes, start + count) >= 13 Then Exit While
            count += 1
        End While
        Return count
    End Function

    ''' <summary>
    ''' Each character becomes one or more values from 0 to 29, with latches and shifts between
    ''' the sub-modes, and each pair of values makes one codeword (30 × first + second). An odd
    ''' count is padded with 29.
    ''' </summary>
    Private Shared Sub CompactText(bytes As Byte(), start As Integer, length As Integer, codewords As List(Of Integer))
        Dim values As New List(Of Integer)()
        Dim subMode As Integer = SubAlpha
        Dim i As Integer = start
        While i < start + length
            ' Safe as a direct byte-to-char conversion, because TextRun admits only ASCII bytes.
            Dim ch As Char = ChrW(bytes(i))
            Dim isUpper As Boolean = ch >= "A"c AndAlso ch <= "Z"c
            Dim isLower As Boolean = ch >= "a"c AndAlso ch <= "z"c
            Dim isSpace As Boolean = ch = " "c
            ' Space is handled separately because it is not in MixedChars. Any other character
            ' missing from that table gives −1.
            Dim mixed As Integer = If(isSpace, 26, MixedChars.IndexOf(ch))
            Select Case subMode
                Case SubAlpha
                    ' Uppercase letters map to 0 to 25, for example "C" to 2.
                    If isUpper OrElse isSpace Then
                        values.Add(If(isSpace, 26, AscW(ch) - 65))
                    ElseIf isLower Then
                        values.Add(27)
                        subMode = SubLower
                        Continue While
                    ElseIf mixed >= 0 Then
                        values.Add(28)
                        subMode = SubMixed
                        Continue While
                    Else
                        ' A one-character shift to punctuation. The sub-mode stays alpha, so the
                        ' next character needs no latch back.
                        values.Add(29)
                        values.Add(PunctChars.IndexOf(ch))
                    End If
                Case SubLower
                    If isLower OrElse isSpace Then
                        ' Lowercase letters map to 0 to 25, for example "c" to 2.
                        values.Add(If(isSpace, 26, AscW(ch) - 97))
                    ElseIf isUpper Then
                        ' Shift to alpha for one character.
                        values.Add(27)
                        values.Add(AscW(ch) - 65)
                    ElseIf mixed >= 0 Then
                        values.Add(28)
                        subMode = SubMixed
                        Continue While
                    Else
                        values.Add(29)
                        values.Add(PunctChars.IndexOf(ch))
                    End If
                Case SubMixed
                    If mixed >= 0 Then
                        values.Add(mixed)
                    ElseIf isUpper Then
                        values.Add(28)
                        subMode = SubAlpha
                        Continue While
                    ElseIf isLower Then
                        values.Add(27)
                        subMode = SubLower
                        Continue While
                    ElseIf i + 1 < start + length AndAlso PunctChars.IndexOf(ChrW(bytes(i + 1))) >= 0 AndAlso MixedChars.IndexOf(ChrW(bytes(i + 1))) < 0 Then
                        ' Two or more punctuation characters in a row are worth a latch.
                        values.Add(25)
                        subMode = SubPunct
                        Continue While
                    Else
                        values.Add(29)
                        values.Add(PunctChars.IndexOf(ch))
                    End If
                ' Punctuation sub-mode: any character outside PunctChars is preceded by 29, which
                ' latches back to alpha, and is then processed again from there.
                Case Else
                    If PunctChars.IndexOf(ch) >= 0 Then
                        values.Add(PunctChars.IndexOf(ch))
                    Else
                        values.Add(29)
                        subMode = SubAlpha
                        Continue While
                    End If
            End Select
            ' Reached only after the character's own value has been written; latch branches skip
            ' this step.
            i += 1
        End While

        ' For example, "AB" gives values 0, 1 and the codeword 1. "ABC" gives 0, 1, 2 plus the pad
        ' 29, so the codewords are 1 and 89.
        If values.Count Mod 2 = 1 Then values.Add(29)
        For v As Integer = 0 To values.Count - 1 Step 2
            ' The largest pair, 29 and 29, gives 899, so text codewords never collide with the
            ' latch values from 900 upward.
            codewords.Add(30 * values(v) + values(v + 1))
        Next
    End Sub

    ''' <summary>
    ''' Groups of up to 44 digits: "1" followed by the digits, read as one number and written in
    ''' base 900, most significant codeword first.
    ''' </summary>
    Private Shared Sub CompactNumeric(bytes As Byte(), start As Integer, length As Integer, codewords As List(Of Integer))
        Dim offset As Integer = 0
        While offset < length
            ' A 13-digit minimum means every group read here has at least 1 digit. Only the last
            ' group can hold fewer than 44.
            Dim count As Integer = Math.Min(44, length - offset)
            ' The leading 1 keeps leading zeros: "007" becomes 1007, which is 1 × 900 + 107, so
            ' the codewords are 1 and 107.
            Dim number As BigInteger = BigInteger.Parse("1" & Encoding.ASCII.GetString(bytes, start + offset, count), Globalization.CultureInfo.InvariantCulture)
            Dim group As New List(Of Integer)()
            While number > 0
                ' Each step takes the lowest base-900 digit and inserts it at the front, so the
                ' most significant codeword ends up first.
                group.Insert(0, CInt(number Mod 900))
                number /= 900
            End While
            codewords.AddRange(group)
            offset += count
        End While
    End Sub

    ''' <summary>
    ''' Latch 924 when the count is a multiple of 6, else 901. Every full group of 6 bytes is read
    ''' as a 48-bit number and written as 5 base-900 codewords; with 901 the last 1 to 5 bytes
    ''' take one codeword each.
    ''' </summary>
    Private Shared Sub CompactBytes(bytes As Byte(), start As Integer, length As Integer, codewords As List(Of Integer))
        ' For example, 12 bytes give 924 followed by 10 codewords. 7 bytes give 901, 5 codewords
        ' for the first six bytes and 1 raw codeword for the last byte.
        codewords.Add(If(length Mod 6 = 0, ByteLatchSix, ByteLatch))
        Dim offset As Integer = 0
        While length - offset >= 6
            Dim number As Long = 0
            For k As Integer = 0 To 5
                ' Six bytes are 48 bits, so the value fits in a Long. 900^5 is larger than 2^48,
                ' so five base-900 digits always suffice.
                number = (number << 8) Or bytes(start + offset + k)
            Next
            Dim group(4) As Integer
            ' Filled from index 4 down, so group(0) is the most significant digit.
            For k As Integer = 4 To 0 Step -1
                group(k) = CInt(number Mod 900)
                number \= 900
            Next
            codewords.AddRange(group)
            offset += 6
        End While
        While offset < length
            ' Leftover bytes are written as their own values, 0 to 255, one codeword each.
            codewords.Add(bytes(start + offset))
            offset += 1
        End While
    End Sub

    ''' <summary>
    ''' Tries every column count from 1 to 30 (rows 3 to 90) and keeps the one that gives the
    ''' largest module on the canvas, using the area left after margins and the human-readable
    ''' text band the raster renderer reserves for matrix codes (FontSize + 8).
    ''' </summary>
    Private Shared Sub ChooseSize(codewordCount As Integer, options As BarcodeOptions, ByRef columns As Integer, ByRef rows As Integer)
        ' With no text band, the whole height inside the margins is available to the symbol.
        Dim textBand As Integer = If(options.ShowText AndAlso options.TextPosition <> TextPosition.None, options.FontSize + 8, 0)
        ' Math.Max keeps both sizes at least 1 even when margins exceed the canvas, so the scale
        ' stays positive and a size is always chosen.
        Dim availableWidth As Double = Math.Max(1, options.Width - 2 * options.Margin)
        Dim availableHeight As Double = Math.Max(1, options.Height - 2 * options.Margin - textBand)
        Dim bestScale As Double = -1
        For c As Integer = 1 To 30
            ' This is the ceiling of count ÷ columns, with at least 3 rows. For example, 28
            ' codewords in 3 columns need 10 rows.
            Dim r As Integer = Math.Max(3, (codewordCount + c - 1) \ c)
            If r > 90 Then Continue For
            ' The module size that fits both directions. For example, on a 400 × 200 canvas with
            ' no margin or text and 28 codewords: 1 column gives 2.38, 2 columns give 3.88, 3
            ' columns give 3.33. So 2 columns and 14 rows win.
            Dim scale As Double = Math.Min(availableWidth / (17 * c + 69), availableHeight / (RowHeight * r))
            ' The strict comparison keeps the smallest column count when two scales tie.
            If scale > bestScale Then
                bestScale = scale
                columns = c
                rows = r
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reed-Solomon over GF(929) with generator (x − 3)(x − 3²)…(x − 3^k). The check codewords
    ''' are the negated remainder of data·x^k, highest degree first.
    ''' </summary>
    Private Shared Function ErrorCorrection(data As List(Of Integer), ecCount As Integer) As Integer()
        ' generator(j) is the coefficient of x^j; the polynomial is monic.
        Dim generator(ecCount) As Integer
        ' The generator starts as the constant 1 and is multiplied by one factor (x − root) per
        ' pass.
        generator(0) = 1
        Dim root As Integer = 1
        For i As Integer = 1 To ecCount
            ' The root on pass i is 3^i mod 929.
            root = root * 3 Mod 929
            ' Runs downward so generator(j − 1) still holds the value from before this pass.
            ' Adding 929 before subtracting keeps the value non-negative, because VB's Mod keeps
            ' the sign of a negative left operand.
            For j As Integer = i To 1 Step -1
                generator(j) = (generator(j - 1) + 929 - generator(j) * root Mod 929) Mod 929
            Next
            ' The constant term only picks up −root × old constant.
            generator(0) = (929 - generator(0) * root Mod 929) Mod 929
        Next

        ' remainder(0) holds the x^(k-1) coefficient.
        Dim remainder(ecCount - 1) As Integer
        ' Polynomial division by shift register. Each data codeword plus the top remainder
        ' coefficient gives a feedback term, which is multiplied by the generator and subtracted
        ' as the remainder shifts up by one degree.
        For Each d As Integer In data
            Dim feedback As Integer = (d + remainder(0)) Mod 929
            For i As Integer = 0 To ecCount - 2
                remainder(i) = (remainder(i + 1) + 929 - feedback * generator(ecCount - 1 - i) Mod 929) Mod 929
            Next
            remainder(ecCount - 1) = (929 - feedback * generator(0) Mod 929) Mod 929
        Next

        For i As Integer = 0 To ecCount - 1
            ' Negating each coefficient mod 929 turns the remainder into the check codewords; 0
            ' stays 0.
            remainder(i) = (929 - remainder(i)) Mod 929
        Next
        Return remainder
    End Function

    ''' <summary>
    ''' Each row is start pattern, left row indicator, the data columns, right row indicator and
    ''' stop pattern, in cluster (row mod 3) × 3. The indicators carry the row count, column count
    ''' and error correction level between them.
    ''' </summary>
    Private Shared Function BuildMatrix(codewords As List(Of Integer), rows As Integer, columns As Integer, ecLevel As Integer) As Boolean(,)
        ' For example, 3 columns give 17 × 3 + 69 = 120 modules.
        Dim width As Integer = 17 * columns + 69
        Dim matrix(rows * RowHeight - 1, width - 1) As Boolean
        For r As Integer = 0 To rows - 1
            ' Rows cycle through the three tables, 0, 1, 2, 0 and so on, which are clusters 0, 3
            ' and 6.
            Dim cluster As Integer = r Mod 3
            ' Groups of three rows step the indicator base by 30, for example 60 for rows 6 to 8.
            Dim rowGroup As Integer = 30 * (r \ 3)
            ' For example, with 10 rows, 3 columns and level 2: the rows value is 3, the level
            ' value is 2 × 3 + 0 = 6 and the columns value is 2.
            Dim rowsValue As Integer = (rows - 1) \ 3
            Dim levelValue As Integer = ecLevel * 3 + (rows - 1) Mod 3
            Dim columnsValue As Integer = columns - 1
            ' The left indicator carries rows, then level, then columns, and the right indicator
            ' carries columns, then rows, then level. Across three consecutive rows both sides
            ' therefore give all three values.
            Dim leftIndicator As Integer = rowGroup + If(cluster = 0, rowsValue, If(cluster = 1, levelValue, columnsValue))
            Dim rightIndicator As Integer = rowGroup + If(cluster = 0, columnsValue, If(cluster = 1, rowsValue, levelValue))

            Dim line As New StringBuilder(StartPattern)
            line.Append(SymbolBits(cluster, leftIndicator))
            For c As Integer = 0 To columns - 1
                ' Row-major reading. It cannot run past the list because padding made the count
                ' exactly rows × columns.
                line.Append(SymbolBits(cluster, codewords(r * columns + c)))
            Next
            line.Append(SymbolBits(cluster, rightIndicator))
            line.Append(StopPattern)

            ' The same bit line is copied into three matrix rows, so a renderer that draws square
            ' modules shows rows three modules high.
            For repeat As Integer = 0 To RowHeight - 1
                For x As Integer = 0 To width - 1
                    matrix(r * RowHeight + repeat, x) = line(x) = "1"c
                Next
            Next
        Next
        Return matrix
    End Function

    Private Shared Function SymbolBits(cluster As Integer, codeword As Integer) As String
        ' Convert.ToString drops leading zero bits, and padding to 17 keeps every symbol the same
        ' width whatever its value.
        Return Convert.ToString(Clusters(cluster)(codeword), 2).PadLeft(17, "0"c)
    End Function

    Private Shared Function LoadClusters() As Integer()()
        ' The pieces are joined first because the array breaks its lines at arbitrary points. Only
        ' the running five-digit offset matters.
        Dim all As String = String.Concat(ClusterData)
        Dim result(2)() As Integer
        For cluster As Integer = 0 To 2
            result(cluster) = New Integer(928) {}
            For i As Integer = 0 To 928
                ' Each table is 929 entries of five hex digits. For example, table 1, codeword 0
                ' starts at character (1 × 929 + 0) × 5 = 4645.
                result(cluster)(i) = Convert.ToInt32(all.Substring((cluster * 929 + i) * 5, 5), 16)
            Next
        Next
        Return result
    End Function
End Class
