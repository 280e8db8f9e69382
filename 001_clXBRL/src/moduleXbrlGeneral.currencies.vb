' Builds, on demand, an in-memory XML table of currency measures. The root element is in the XBRL
' instance namespace, and each child is named by a currency code in the ISO 4217 namespace and
' carries a display name, a symbol and a culture identifier. The whole table is one nested LINQ to
' XML constructor expression, so the tree is built from the inside out and attached to a new
' document in a single Add call. Nothing is cached or shared: every call returns an independent
' document that the caller owns and may edit freely.
Imports System.Xml.Schema
Imports System.Xml.Linq
Imports System.Net.Http
Imports System.Windows.Forms

Partial Public Module moduleXbrlGeneral

    Public Function getMeasuresCurrencyXDocument() As XDocument
        ' The declaration records only the version and encoding, and Standalone is passed as
        ' Nothing so no standalone attribute is written. XDocument.ToString leaves the declaration
        ' out, while saving to a file path or stream writes it. A writer using this ASCII encoding
        ' has to write characters such as the euro or rupee signs in the symbol attributes as
        ' numeric character references rather than raw bytes.
        Dim doc As New XDocument(New XDeclaration("1.0", "us-ascii", Nothing))
        ' The comment node is added before the root, so it is written ahead of the root element in
        ' the output. LINQ to XML allows comments at document level, but it throws if a second
        ' root element is added to the same document.
        doc.Add(New XComment("copyright 2017, Jalnovex, Inc."))
        ' Two namespace declarations are attached to the root as attributes. The one in the xmlns
        ' namespace binds the prefix iso4217 to the ISO 4217 namespace, and the plain xmlns
        ' attribute makes the instance namespace the default. On output, the root therefore
        ' appears without a prefix and each child appears as, for example, iso4217:EUR. Symbols
        ' are not unique ("$" appears on many entries), and neither are culture identifiers, since
        ' KPW and KRW both carry "ko-KR". A first-match search by "ko-KR" returns KPW because it
        ' comes earlier. Several entries have an empty cultureId, which any culture lookup must
        ' handle.
        doc.Add(
        New XElement(XName.Get("root", "http://www.xbrl.org/2003/instance"),
            New XAttribute(XName.Get("iso4217", "http://www.w3.org/2000/xmlns/"), "http://www.xbrl.org/2003/iso4217"),
            New XAttribute(XName.Get("xmlns", ""), "http://www.xbrl.org/2003/instance"),
            New XElement(XName.Get("ALL", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Albania Lek"), New XAttribute(XName.Get("symbol", ""), "Lek"), New XAttribute(XName.Get("cultureId", ""), "sq-AL")),
            New XElement(XName.Get("AFN", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Afghanistan Afghani"), New XAttribute(XName.Get("symbol", ""), "؋"), New XAttribute(XName.Get("cultureId", ""), "ps-AF")),
            New XElement(XName.Get("ARS", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Argentina Peso"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "es-AR")),
            New XElement(XName.Get("AWG", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Aruba Guilder"), New XAttribute(XName.Get("symbol", ""), "ƒ"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("AUD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Australia Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "en-AU")),
            New XElement(XName.Get("AZN", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Azerbaijan New Manat"), New XAttribute(XName.Get("symbol", ""), "ман"), New XAttribute(XName.Get("cultureId", ""), "az-Cyrl")),
            New XElement(XName.Get("BSD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Bahamas Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("BBD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Barbados Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("BYN", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Belarus Ruble"), New XAttribute(XName.Get("symbol", ""), "Br"), New XAttribute(XName.Get("cultureId", ""), "be-BY")),
            New XElement(XName.Get("BZD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Belize Dollar"), New XAttribute(XName.Get("symbol", ""), "BZ$"), New XAttribute(XName.Get("cultureId", ""), "en-BZ")),
            New XElement(XName.Get("BMD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Bermuda Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("BOB", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Bolivia Bolíviano"), New XAttribute(XName.Get("symbol", ""), "$b"), New XAttribute(XName.Get("cultureId", ""), "es-BO")),
            New XElement(XName.Get("BAM", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Bosnia and Herzegovina Convertible Marka"), New XAttribute(XName.Get("symbol", ""), "KM"), New XAttribute(XName.Get("cultureId", ""), "bs-Cyr")),
            New XElement(XName.Get("BWP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Botswana Pula"), New XAttribute(XName.Get("symbol", ""), "P"), New XAttribute(XName.Get("cultureId", ""), "tn-BW")),
            New XElement(XName.Get("BGN", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Bulgaria Lev"), New XAttribute(XName.Get("symbol", ""), "лв"), New XAttribute(XName.Get("cultureId", ""), "bg-BG")),
            New XElement(XName.Get("BRL", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Brazil Real"), New XAttribute(XName.Get("symbol", ""), "R$"), New XAttribute(XName.Get("cultureId", ""), "pt-BR")),
            New XElement(XName.Get("BND", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Brunei Darussalam Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "ms-BN")),
            New XElement(XName.Get("KHR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Cambodia Riel"), New XAttribute(XName.Get("symbol", ""), "៛"), New XAttribute(XName.Get("cultureId", ""), "km-KH")),
            New XElement(XName.Get("CAD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Canada Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "en-CA")),
            New XElement(XName.Get("KYD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Cayman Islands Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("CLP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Chile Peso"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "es-CL")),
            New XElement(XName.Get("CNY", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "China Yuan Renminbi"), New XAttribute(XName.Get("symbol", ""), "¥"), New XAttribute(XName.Get("cultureId", ""), "zh-CN")),
            New XElement(XName.Get("COP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Colombia Peso"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "es-CO")),
            New XElement(XName.Get("CRC", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Costa Rica Colon"), New XAttribute(XName.Get("symbol", ""), "₡"), New XAttribute(XName.Get("cultureId", ""), "es-CR")),
            New XElement(XName.Get("HRK", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Croatia Kuna"), New XAttribute(XName.Get("symbol", ""), "kn"), New XAttribute(XName.Get("cultureId", ""), "hr-HR")),
            New XElement(XName.Get("CUP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Cuba Peso"), New XAttribute(XName.Get("symbol", ""), "₱"), New XAttribute(XName.Get("cultureId", ""), "es-CU")),
            New XElement(XName.Get("CZK", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Czech Republic Koruna"), New XAttribute(XName.Get("symbol", ""), "Kč"), New XAttribute(XName.Get("cultureId", ""), "cs-CZ")),
            New XElement(XName.Get("DKK", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Denmark Krone"), New XAttribute(XName.Get("symbol", ""), "kr"), New XAttribute(XName.Get("cultureId", ""), "da-DK")),
            New XElement(XName.Get("DOP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Dominican Republic Peso"), New XAttribute(XName.Get("symbol", ""), "RD$"), New XAttribute(XName.Get("cultureId", ""), "es-DO")),
            New XElement(XName.Get("XCD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "East Caribbean Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "en-029")),
            New XElement(XName.Get("EGP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Egypt Pound"), New XAttribute(XName.Get("symbol", ""), "£"), New XAttribute(XName.Get("cultureId", ""), "ar-EG")),
            New XElement(XName.Get("SVC", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "El Salvador Colon"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "es-SV")),
            New XElement(XName.Get("EUR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Euro Member Countries"), New XAttribute(XName.Get("symbol", ""), "€"), New XAttribute(XName.Get("cultureId", ""), "de-DE")),
            New XElement(XName.Get("FKP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Falkland Islands (Malvinas) Pound"), New XAttribute(XName.Get("symbol", ""), "£"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("FJD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Fiji Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("GHS", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Ghana Cedi"), New XAttribute(XName.Get("symbol", ""), "¢"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("GIP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Gibraltar Pound"), New XAttribute(XName.Get("symbol", ""), "£"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("GTQ", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Guatemala Quetzal"), New XAttribute(XName.Get("symbol", ""), "Q"), New XAttribute(XName.Get("cultureId", ""), "es-GT")),
            New XElement(XName.Get("GGP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Guernsey Pound"), New XAttribute(XName.Get("symbol", ""), "£"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("GYD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Guyana Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("HNL", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Honduras Lempira"), New XAttribute(XName.Get("symbol", ""), "L"), New XAttribute(XName.Get("cultureId", ""), "es-HN")),
            New XElement(XName.Get("HKD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Hong Kong Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "en-HK")),
            New XElement(XName.Get("HUF", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Hungary Forint"), New XAttribute(XName.Get("symbol", ""), "Ft"), New XAttribute(XName.Get("cultureId", ""), "hu-HU")),
            New XElement(XName.Get("ISK", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Iceland Krona"), New XAttribute(XName.Get("symbol", ""), "kr"), New XAttribute(XName.Get("cultureId", ""), "is-IS")),
            New XElement(XName.Get("INR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "India Rupee"), New XAttribute(XName.Get("symbol", ""), "₹"), New XAttribute(XName.Get("cultureId", ""), "en-in")),
            New XElement(XName.Get("IDR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Indonesia Rupiah"), New XAttribute(XName.Get("symbol", ""), "Rp"), New XAttribute(XName.Get("cultureId", ""), "en-ID")),
            New XElement(XName.Get("IRR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Iran Rial"), New XAttribute(XName.Get("symbol", ""), "﷼"), New XAttribute(XName.Get("cultureId", ""), "fa-IR")),
            New XElement(XName.Get("IMP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Isle of Man Pound"), New XAttribute(XName.Get("symbol", ""), "£"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("ILS", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Israel Shekel"), New XAttribute(XName.Get("symbol", ""), "₪"), New XAttribute(XName.Get("cultureId", ""), "he-IL")),
            New XElement(XName.Get("JMD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Jamaica Dollar"), New XAttribute(XName.Get("symbol", ""), "J$"), New XAttribute(XName.Get("cultureId", ""), "en-JM")),
            New XElement(XName.Get("JPY", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Japan Yen"), New XAttribute(XName.Get("symbol", ""), "¥"), New XAttribute(XName.Get("cultureId", ""), "ja-JP")),
            New XElement(XName.Get("JEP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Jersey Pound"), New XAttribute(XName.Get("symbol", ""), "£"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("KZT", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Kazakhstan Tenge"), New XAttribute(XName.Get("symbol", ""), "лв"), New XAttribute(XName.Get("cultureId", ""), "kk-KZ")),
            New XElement(XName.Get("KPW", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Korea (North) Won"), New XAttribute(XName.Get("symbol", ""), "₩"), New XAttribute(XName.Get("cultureId", ""), "ko-KR")),
            New XElement(XName.Get("KRW", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Korea (South) Won"), New XAttribute(XName.Get("symbol", ""), "₩"), New XAttribute(XName.Get("cultureId", ""), "ko-KR")),
            New XElement(XName.Get("KGS", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Kyrgyzstan Som"), New XAttribute(XName.Get("symbol", ""), "лв"), New XAttribute(XName.Get("cultureId", ""), "ky-KG")),
            New XElement(XName.Get("LAK", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Laos Kip"), New XAttribute(XName.Get("symbol", ""), "₭"), New XAttribute(XName.Get("cultureId", ""), "lo-LA")),
            New XElement(XName.Get("LBP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Lebanon Pound"), New XAttribute(XName.Get("symbol", ""), "£"), New XAttribute(XName.Get("cultureId", ""), "ar-LB")),
            New XElement(XName.Get("LRD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Liberia Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("MKD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Macedonia Denar"), New XAttribute(XName.Get("symbol", ""), "ден"), New XAttribute(XName.Get("cultureId", ""), "mk-MK")),
            New XElement(XName.Get("MYR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Malaysia Ringgit"), New XAttribute(XName.Get("symbol", ""), "RM"), New XAttribute(XName.Get("cultureId", ""), "en-MY")),
            New XElement(XName.Get("MUR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Mauritius Rupee"), New XAttribute(XName.Get("symbol", ""), "₨"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("MXN", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Mexico Peso"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "es-MX")),
            New XElement(XName.Get("MNT", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Mongolia Tughrik"), New XAttribute(XName.Get("symbol", ""), "₮"), New XAttribute(XName.Get("cultureId", ""), "mn-MN")),
            New XElement(XName.Get("MZN", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Mozambique Metical"), New XAttribute(XName.Get("symbol", ""), "MT"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("NAD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Namibia Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("NPR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Nepal Rupee"), New XAttribute(XName.Get("symbol", ""), "₨"), New XAttribute(XName.Get("cultureId", ""), "ne-NP")),
            New XElement(XName.Get("ANG", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Netherlands Antilles Guilder"), New XAttribute(XName.Get("symbol", ""), "ƒ"), New XAttribute(XName.Get("cultureId", ""), "nl-NL")),
            New XElement(XName.Get("NZD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "New Zealand Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "en-NZ")),
            New XElement(XName.Get("NIO", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Nicaragua Cordoba"), New XAttribute(XName.Get("symbol", ""), "C$"), New XAttribute(XName.Get("cultureId", ""), "es-NI")),
            New XElement(XName.Get("NGN", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Nigeria Naira"), New XAttribute(XName.Get("symbol", ""), "₦"), New XAttribute(XName.Get("cultureId", ""), "yo-NG")),
            New XElement(XName.Get("NOK", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Norway Krone"), New XAttribute(XName.Get("symbol", ""), "kr"), New XAttribute(XName.Get("cultureId", ""), "nn-NO")),
            New XElement(XName.Get("OMR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Oman Rial"), New XAttribute(XName.Get("symbol", ""), "﷼"), New XAttribute(XName.Get("cultureId", ""), "ar-OM")),
            New XElement(XName.Get("PKR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Pakistan Rupee"), New XAttribute(XName.Get("symbol", ""), "₨"), New XAttribute(XName.Get("cultureId", ""), "ur-PK")),
            New XElement(XName.Get("PAB", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Panama Balboa"), New XAttribute(XName.Get("symbol", ""), "B/."), New XAttribute(XName.Get("cultureId", ""), "es-PA")),
            New XElement(XName.Get("PYG", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Paraguay Guarani"), New XAttribute(XName.Get("symbol", ""), "Gs"), New XAttribute(XName.Get("cultureId", ""), "es-PY")),
            New XElement(XName.Get("PEN", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Peru Sol"), New XAttribute(XName.Get("symbol", ""), "S/."), New XAttribute(XName.Get("cultureId", ""), "es-PE")),
            New XElement(XName.Get("PHP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Philippines Peso"), New XAttribute(XName.Get("symbol", ""), "₱"), New XAttribute(XName.Get("cultureId", ""), "fil-PH")),
            New XElement(XName.Get("PLN", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Poland Zloty"), New XAttribute(XName.Get("symbol", ""), "zł"), New XAttribute(XName.Get("cultureId", ""), "pl-PL")),
            New XElement(XName.Get("QAR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Qatar Riyal"), New XAttribute(XName.Get("symbol", ""), "﷼"), New XAttribute(XName.Get("cultureId", ""), "ar-QA")),
            New XElement(XName.Get("RON", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Romania New Leu"), New XAttribute(XName.Get("symbol", ""), "lei"), New XAttribute(XName.Get("cultureId", ""), "ro-RO")),
            New XElement(XName.Get("RUB", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Russia Ruble"), New XAttribute(XName.Get("symbol", ""), "₽"), New XAttribute(XName.Get("cultureId", ""), "ru-RU")),
            New XElement(XName.Get("SHP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Saint Helena Pound"), New XAttribute(XName.Get("symbol", ""), "£"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("SAR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Saudi Arabia Riyal"), New XAttribute(XName.Get("symbol", ""), "﷼"), New XAttribute(XName.Get("cultureId", ""), "ar-SA")),
            New XElement(XName.Get("RSD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Serbia Dinar"), New XAttribute(XName.Get("symbol", ""), "Дин."), New XAttribute(XName.Get("cultureId", ""), "sr-Cyrl")),
            New XElement(XName.Get("SCR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Seychelles Rupee"), New XAttribute(XName.Get("symbol", ""), "₨"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("SGD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Singapore Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "en-SG")),
            New XElement(XName.Get("SBD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Solomon Islands Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("SOS", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Somalia Shilling"), New XAttribute(XName.Get("symbol", ""), "S"), New XAttribute(XName.Get("cultureId", ""), "so-SO")),
            New XElement(XName.Get("ZAR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "South Africa Rand"), New XAttribute(XName.Get("symbol", ""), "R"), New XAttribute(XName.Get("cultureId", ""), "en-ZA")),
            New XElement(XName.Get("LKR", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Sri Lanka Rupee"), New XAttribute(XName.Get("symbol", ""), "₨"), New XAttribute(XName.Get("cultureId", ""), "si-LK")),
            New XElement(XName.Get("SEK", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Sweden Krona"), New XAttribute(XName.Get("symbol", ""), "kr"), New XAttribute(XName.Get("cultureId", ""), "sv-SE")),
            New XElement(XName.Get("CHF", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Switzerland Franc"), New XAttribute(XName.Get("symbol", ""), "CHF"), New XAttribute(XName.Get("cultureId", ""), "fr-CH")),
            New XElement(XName.Get("SRD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Suriname Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("SYP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Syria Pound"), New XAttribute(XName.Get("symbol", ""), "£"), New XAttribute(XName.Get("cultureId", ""), "ar-SY")),
            New XElement(XName.Get("TWD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Taiwan New Dollar"), New XAttribute(XName.Get("symbol", ""), "NT$"), New XAttribute(XName.Get("cultureId", ""), "zh-TW")),
            New XElement(XName.Get("THB", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Thailand Baht"), New XAttribute(XName.Get("symbol", ""), "฿"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("TTD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Trinidad and Tobago Dollar"), New XAttribute(XName.Get("symbol", ""), "TT$"), New XAttribute(XName.Get("cultureId", ""), "en-TT")),
            New XElement(XName.Get("TRY", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Turkey Lira"), New XAttribute(XName.Get("symbol", ""), ""), New XAttribute(XName.Get("cultureId", ""), "tr-TR")),
            New XElement(XName.Get("TVD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Tuvalu Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "")),
            New XElement(XName.Get("UAH", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Ukraine Hryvnia"), New XAttribute(XName.Get("symbol", ""), "₴"), New XAttribute(XName.Get("cultureId", ""), "uk-UA")),
            New XElement(XName.Get("GBP", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "United Kingdom Pound"), New XAttribute(XName.Get("symbol", ""), "£"), New XAttribute(XName.Get("cultureId", ""), "en-GB")),
            New XElement(XName.Get("USD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "United States Dollar"), New XAttribute(XName.Get("symbol", ""), "$"), New XAttribute(XName.Get("cultureId", ""), "en-US")),
            New XElement(XName.Get("UYU", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Uruguay Peso"), New XAttribute(XName.Get("symbol", ""), "$U"), New XAttribute(XName.Get("cultureId", ""), "es-UY")),
            New XElement(XName.Get("UZS", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Uzbekistan Som"), New XAttribute(XName.Get("symbol", ""), "лв"), New XAttribute(XName.Get("cultureId", ""), "uz-Cyrl")),
            New XElement(XName.Get("VEF", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Venezuela Bolivar"), New XAttribute(XName.Get("symbol", ""), "Bs"), New XAttribute(XName.Get("cultureId", ""), "es-VE")),
            New XElement(XName.Get("VND", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Viet Nam Dong"), New XAttribute(XName.Get("symbol", ""), "₫"), New XAttribute(XName.Get("cultureId", ""), "vi-VN")),
            New XElement(XName.Get("YER", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Yemen Rial"), New XAttribute(XName.Get("symbol", ""), "﷼"), New XAttribute(XName.Get("cultureId", ""), "ar-YE")),
            New XElement(XName.Get("ZWD", "http://www.xbrl.org/2003/iso4217"), New XAttribute(XName.Get("definition", ""), "Zimbabwe Dollar"), New XAttribute(XName.Get("symbol", ""), "Z$"), New XAttribute(XName.Get("cultureId", ""), "en-ZW"))))
        ' Returns the document as built, with its declaration, leading comment and single
        ' populated root. No schema validation runs, so the caller receives exactly the entries
        ' listed in the constructor, in that order.
        Return doc
    End Function


End Module
