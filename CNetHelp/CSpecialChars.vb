''' <summary>
''' Converts HTML character references between numeric form ("&amp;#233;") and named form
''' ("&amp;eacute;"). Codes must include the leading "&amp;" and the trailing ";", because nothing
''' is parsed, only looked up.
''' </summary>
Public Class CSpecialChars

    ''' <summary>
    ''' Set 1 and set 2 each have two collections. mcolNums is keyed by named code and gives the
    ''' numeric code, and mcolChars is keyed by numeric code and gives the named code. Collection
    ''' keys ignore case, so names that differ only in case, such as "&amp;Agrave;" and
    ''' "&amp;agrave;", cannot share one collection, and one spelling lives in each set.
    ''' </summary>
    Private mcolChars1, mcolChars2 As Collection
    Private mcolNums1, mcolNums2 As Collection

    ''' <summary>
    ''' Returns the numeric code for a named code, or Nothing when the name is unknown. Lookups
    ''' ignore case, so "&amp;NBSP;" gives "&amp;#160;".
    ''' </summary>
    Function GetNumCode(ByVal vstrCharCode As String) As String
        ' A lookup for a missing key raises an error that is skipped, which leaves the variable
        ' unset. Len then reports 0, and that is how "not found" is detected.
        On Error Resume Next
        Dim strNumCode As String
        Dim strNumCodeAlt As String
        Dim strCharCode As String

        strNumCode = mcolNums1.Item(vstrCharCode)
        strNumCodeAlt = mcolNums2.Item(vstrCharCode)

        ' When set 2 has no match, the name has no twin there, and set 1's answer, possibly
        ' Nothing, is final.
        If Len(strNumCodeAlt) = 0 Then
            GetNumCode = strNumCode
        Else
            '  Test the possoble reversed value too
            strCharCode = mcolChars1.Item(strNumCode)
            Dim strCharCodeAlt As String
            strCharCodeAlt = mcolChars2.Item(strNumCodeAlt)
            ' Both sets match when the name has a case twin. Set 2 wins only on an exact,
            ' case-sensitive match with its stored name, so "&agrave;" gives "&#224;" while
            ' "&Agrave;" or "&AGRAVE;" gives "&#192;". A name held only in set 2, such as
            ' "&divide;", is found only in its exact case.
            If StrComp(vstrCharCode, strCharCodeAlt, vbBinaryCompare) <> 0 Then
                GetNumCode = strNumCode
            Else
                GetNumCode = strNumCodeAlt
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the named code for a numeric code, or Nothing when it is unknown. Each numeric code
    ''' in init is added once, so at most one set matches, and the test below returns that set's
    ''' answer. Hex forms such as "&amp;#xE9;" are not keys.
    ''' </summary>
    Function GetCharCode(ByVal vstrNumCode As String) As String
        On Error Resume Next
        Dim strCharCode As String
        Dim strCharCodeAlt As String
        Dim strNumCode As String

        strCharCode = mcolChars1.Item(vstrNumCode)
        strCharCodeAlt = mcolChars2.Item(vstrNumCode)

        If Len(strCharCodeAlt) = 0 Then
            GetCharCode = strCharCode
        Else
            '  Test the possoble reversed value too
            strNumCode = mcolNums1.Item(strCharCode)
            Dim strNumCodeAlt As String
            strNumCodeAlt = mcolNums2.Item(strCharCodeAlt)
            If StrComp(vstrNumCode, strNumCodeAlt, vbBinaryCompare) <> 0 Then
                GetCharCode = strCharCode
            Else
                GetCharCode = strCharCodeAlt
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds one entry in both directions. A key already present in the collection, ignoring case,
    ''' raises an error, so a name or number repeated within one set makes the constructor fail.
    ''' </summary>
    Private Sub AddCol1(ByVal vstrNumCode As String, ByVal vstrCharCode As String)
        mcolNums1.Add(vstrNumCode, vstrCharCode)
        mcolChars1.Add(vstrCharCode, vstrNumCode)
    End Sub

    ''' <summary>
    ''' Same as AddCol1 but for set 2. That set holds the second spelling of each case-twin name,
    ''' plus a few names that have no twin.
    ''' </summary>
    Private Sub AddCol2(ByVal vstrNumCode As String, ByVal vstrCharCode As String)
        mcolNums2.Add(vstrNumCode, vstrCharCode)
        mcolChars2.Add(vstrCharCode, vstrNumCode)
    End Sub

    ''' <summary>
    ''' Builds all four collections from scratch. A name that equals another when case is ignored
    ''' must go to the opposite set from its twin, e.g. "&amp;Alpha;" in set 1 and "&amp;alpha;" in
    ''' set 2. Putting both in one set stops the constructor with a duplicate-key error.
    ''' </summary>
    Private Sub init()
        '  Add two collections
        mcolChars1 = New Collection
        mcolChars2 = New Collection
        mcolNums1 = New Collection
        mcolNums2 = New Collection


        '  Add all special Char's data
        AddCol1("&#160;", "&nbsp;")    ' space
        AddCol1("&#161;", "&iexcl;")    '  inverted exclamation mark
        AddCol1("&#162;", "&cent;")    '  cent sign
        AddCol1("&#163;", "&pound;")    '  pound sterling sign
        AddCol1("&#164;", "&curren;")    '  general currency sign
        AddCol1("&#165;", "&yen;")    '  yen sign
        AddCol1("&#166;", "&brvbar;")    '  broken (vertical) bar
        AddCol1("&#167;", "&sect;")    '  section sign
        AddCol1("&#168;", "&uml;")    '  umlaut (dieresis)
        AddCol1("&#169;", "&copy;")    '  copyright sign
        AddCol1("&#170;", "&ordf;")    '  ordinal indicator, feminine
        AddCol1("&#171;", "&laquo;")    '  angle quotation mark, left
        AddCol1("&#172;", "&not;")    '  not sign
        AddCol1("&#173;", "&shy;")    '  soft hyphen
        AddCol1("&#174;", "&reg;")    '  registered sign
        AddCol1("&#175;", "&macr;")    '  macron
        AddCol1("&#176;", "&deg;")    '  degree sign
        AddCol1("&#177;", "&plusmn;")    '  plus-or-minus sign
        AddCol1("&#178;", "&sup2;")    '  superscript two
        AddCol1("&#179;", "&sup3;")    '  superscript three
        AddCol1("&#180;", "&acute;")    '  acute accent
        AddCol1("&#181;", "&micro;")    '  micro sign
        AddCol1("&#182;", "&para;")    '  pilcrow (paragraph sign)
        AddCol1("&#183;", "&middot;")    '  middle dot
        AddCol1("&#184;", "&cedil;")    '  cedilla
        AddCol1("&#185;", "&sup1;")    '  superscript one
        AddCol1("&#186;", "&ordm;")    '  ordinal indicator, masculine
        AddCol1("&#187;", "&raquo;")    '  angle quotation mark, right
        AddCol1("&#188;", "&frac14;")    '  fraction one-quarter
        AddCol1("&#189;", "&frac12;")    '  fraction one-half
        AddCol1("&#190;", "&frac34;")    '  fraction three-quarters
        AddCol1("&#191;", "&iquest;")    '  inverted question mark
        AddCol1("&#192;", "&Agrave;")    '  capital A, grave accent
        AddCol1("&#193;", "&Aacute;")    '  capital A, acute accent
        AddCol1("&#194;", "&Acirc;")    '  capital A, circumflex accent
        AddCol1("&#195;", "&Atilde;")    '  capital A, tilde
        AddCol1("&#196;", "&Auml;")    '  capital A, dieresis or umlaut mark
        AddCol1("&#197;", "&Aring;")    '  capital A, ring
        AddCol1("&#198;", "&AElig;")    '  capital AE diphthong (ligature)
        AddCol1("&#199;", "&Ccedil;")    '  capital C, cedilla
        AddCol1("&#200;", "&Egrave;")    '  capital E, grave accent
        AddCol1("&#201;", "&Eacute;")    '  capital E, acute accent
        AddCol1("&#202;", "&Ecirc;")    '  capital E, circumflex accent
        AddCol1("&#203;", "&Euml;")    '  capital E, dieresis or umlaut mark
        AddCol1("&#204;", "&Igrave;")    '  capital I, grave accent
        AddCol1("&#205;", "&Iacute;")    '  capital I, acute accent
        AddCol1("&#206;", "&Icirc;")    '  capital I, circumflex accent
        AddCol1("&#207;", "&Iuml;")    '  capital I, dieresis or umlaut mark
        AddCol1("&#208;", "&ETH;")    '  capital Eth, Icelandic
        AddCol1("&#209;", "&Ntilde;")    '  capital N, tilde
        AddCol1("&#210;", "&Ograve;")    '  capital O, grave accent
        AddCol1("&#211;", "&Oacute;")    '  capital O, acute accent
        AddCol1("&#212;", "&Ocirc;")    '  capital O, circumflex accent
        AddCol1("&#213;", "&Otilde;")    '  capital O, tilde
        AddCol1("&#214;", "&Ouml;")    '  capital O, dieresis or umlaut mark
        AddCol1("&#215;", "&times;")    '  multiply sign
        AddCol1("&#216;", "&Oslash;")    '  capital O, slash
        AddCol1("&#217;", "&Ugrave;")    '  capital U, grave accent
        AddCol1("&#218;", "&Uacute;")    '  capital U, acute accent
        AddCol1("&#219;", "&Ucirc;")    '  capital U, circumflex accent
        AddCol1("&#220;", "&Uuml;")    '  capital U, dieresis or umlaut mark
        AddCol1("&#221;", "&Yacute;")    '  capital Y, acute accent
        AddCol1("&#222;", "&THORN;")    '  capital THORN, Icelandic
        AddCol1("&#223;", "&szlig;")    '  small sharp s, German (sz ligature)
        ' The lower-case Latin letters go to set 2 because their upper-case twins above are in set
        ' 1.
        AddCol2("&#224;", "&agrave;")    '  small a, grave accent
        AddCol2("&#225;", "&aacute;")    '  small a, acute accent
        AddCol2("&#226;", "&acirc;")    '  small a, circumflex accent
        AddCol2("&#227;", "&atilde;")    '  small a, tilde
        AddCol2("&#228;", "&auml;")    '  small a, dieresis or umlaut mark
        AddCol2("&#229;", "&aring;")    '  small a, ring
        AddCol2("&#230;", "&aelig;")    '  small ae diphthong (ligature)
        AddCol2("&#231;", "&ccedil;")    '  small c, cedilla
        AddCol2("&#232;", "&egrave;")    '  small e, grave accent
        AddCol2("&#233;", "&eacute;")    '  small e, acute accent
        AddCol2("&#234;", "&ecirc;")    '  small e, circumflex accent
        AddCol2("&#235;", "&euml;")    '  small e, dieresis or umlaut mark
        AddCol2("&#236;", "&igrave;")    '  small i, grave accent
        AddCol2("&#237;", "&iacute;")    '  small i, acute accent
        AddCol2("&#238;", "&icirc;")    '  small i, circumflex accent
        AddCol2("&#239;", "&iuml;")    '  small i, dieresis or umlaut mark
        AddCol2("&#240;", "&eth;")    '  small eth, Icelandic
        AddCol2("&#241;", "&ntilde;")    '  small n, tilde
        AddCol2("&#242;", "&ograve;")    '  small o, grave accent
        AddCol2("&#243;", "&oacute;")    '  small o, acute accent
        AddCol2("&#244;", "&ocirc;")    '  small o, circumflex accent
        AddCol2("&#245;", "&otilde;")    '  small o, tilde
        AddCol2("&#246;", "&ouml;")    '  small o, dieresis or umlaut mark
        AddCol2("&#247;", "&divide;")    '  divide sign
        AddCol2("&#248;", "&oslash;")    '  small o, slash
        AddCol2("&#249;", "&ugrave;")    '  small u, grave accent
        AddCol2("&#250;", "&uacute;")    '  small u, acute accent
        AddCol2("&#251;", "&ucirc;")    '  small u, circumflex accent
        AddCol2("&#252;", "&uuml;")    '  small u, dieresis or umlaut mark
        AddCol2("&#253;", "&yacute;")    '  small y, acute accent
        AddCol2("&#254;", "&thorn;")    '  small thorn, Icelandic
        AddCol2("&#255;", "&yuml;")    '  small y, dieresis or umlaut mark
        AddCol1("&#402;", "&fnof;")    '  latin small f with hook = function = florin, U+0192 ISOtech
        '  <!-- Greek -->
        AddCol1("&#913;", "&Alpha;")    '  greek capital letter alpha, U+0391
        AddCol1("&#914;", "&Beta;")    '  greek capital letter beta, U+0392
        AddCol1("&#915;", "&Gamma;")    '  greek capital letter gamma,U+0393 ISOgrk3
        AddCol1("&#916;", "&Delta;")    '  greek capital letter delta,U+0394 ISOgrk3
        AddCol1("&#917;", "&Epsilon;")    '  greek capital letter epsilon, U+0395
        AddCol1("&#918;", "&Zeta;")    '  greek capital letter zeta, U+0396
        AddCol1("&#919;", "&Eta;")    '  greek capital letter eta, U+0397
        AddCol1("&#920;", "&Theta;")    '  greek capital letter theta,U+0398 ISOgrk3
        AddCol1("&#921;", "&Iota;")    '  greek capital letter iota, U+0399
        AddCol1("&#922;", "&Kappa;")    '  greek capital letter kappa, U+039A
        AddCol1("&#923;", "&Lambda;")    '  greek capital letter lambda,U+039B ISOgrk3
        AddCol1("&#924;", "&Mu;")    '  greek capital letter mu, U+039C
        AddCol1("&#925;", "&Nu;")    '  greek capital letter nu, U+039D
        AddCol1("&#926;", "&Xi;")    '  greek capital letter xi, U+039E ISOgrk3
        AddCol1("&#927;", "&Omicron;")    '  greek capital letter omicron, U+039F
        AddCol1("&#928;", "&Pi;")    '  greek capital letter pi, U+03A0' ISOgrk3
        AddCol1("&#929;", "&Rho;")    '  greek capital letter rho, U+03A1
        AddCol1("&#931;", "&Sigma;")    '  greek capital letter sigma, U+03A3 ISOgrk3
        AddCol1("&#932;", "&Tau;")    '  greek capital letter tau, U+03A4
        AddCol1("&#933;", "&Upsilon;")    '  greek capital letter upsilon, U+03A5 ISOgrk3
        AddCol1("&#934;", "&Phi;")    '  greek capital letter phi,U+03A6 ISOgrk3
        AddCol1("&#935;", "&Chi;")    '  greek capital letter chi, U+03A7
        AddCol1("&#936;", "&Psi;")    '  greek capital letter psi,U+03A8 ISOgrk3
        AddCol1("&#937;", "&Omega;")    '  greek capital letter omega,U+03A9 ISOgrk3
        ' Lower-case Greek goes to set 2 because the capitals above are in set 1.
        AddCol2("&#945;", "&alpha;")    '  greek small letter alpha, U+03B1
        AddCol2("&#946;", "&beta;")    '  greek small letter beta, U+03B2
        AddCol2("&#947;", "&gamma;")    '  greek small letter gamma,U+03B3 ISOgrk3
        AddCol2("&#948;", "&delta;")    '  greek small letter delta,U+03B4 ISOgrk3
        AddCol2("&#949;", "&epsilon;")    '  greek small letter epsilon,U+03B5 ISOgrk3
        AddCol2("&#950;", "&zeta;")    '  greek small letter zeta, U+03B6
        AddCol2("&#951;", "&eta;")    '  greek small letter eta, U+03B7
        AddCol2("&#952;", "&theta;")    '  greek small letter theta,U+03B8 ISOgrk3
        AddCol2("&#953;", "&iota;")    '  greek small letter iota, U+03B9
        AddCol2("&#954;", "&kappa;")    '  greek small letter kappa,U+03BA ISOgrk3
        AddCol2("&#955;", "&lambda;")    '  greek small letter lambda,U+03BB ISOgrk3
        AddCol2("&#956;", "&mu;")    '  greek small letter mu, U+03BC ISOgrk3
        AddCol2("&#957;", "&nu;")    '  greek small letter nu, U+03BD ISOgrk3
        AddCol2("&#958;", "&xi;")    '  greek small letter xi, U+03BE ISOgrk3
        AddCol2("&#959;", "&omicron;")    '  greek small letter omicron, U+03BF NEW
        AddCol2("&#960;", "&pi;")    '  greek small letter pi, U+03C0 ISOgrk3
        AddCol2("&#961;", "&rho;")    '  greek small letter rho, U+03C1 ISOgrk3
        AddCol2("&#962;", "&sigmaf;")    '  greek small letter final sigma,U+03C2 ISOgrk3
        AddCol2("&#963;", "&sigma;")    '  greek small letter sigma,U+03C3 ISOgrk3
        AddCol2("&#964;", "&tau;")    '  greek small letter tau, U+03C4 ISOgrk3
        AddCol2("&#965;", "&upsilon;")    '  greek small letter upsilon,U+03C5 ISOgrk3
        AddCol2("&#966;", "&phi;")    '  greek small letter phi, U+03C6 ISOgrk3
        AddCol2("&#967;", "&chi;")    '  greek small letter chi, U+03C7 ISOgrk3
        AddCol2("&#968;", "&psi;")    '  greek small letter psi, U+03C8 ISOgrk3
        AddCol2("&#969;", "&omega;")    '  greek small letter omega,U+03C9 ISOgrk3
        AddCol2("&#977;", "&thetasym;")    '  greek small letter theta symbol,U+03D1 NEW
        AddCol1("&#978;", "&upsih;")    '  greek upsilon with hook symbol,U+03D2 NEW
        AddCol1("&#982;", "&piv;")    '  greek pi symbol, U+03D6 ISOgrk3
        '  <!-- General Punctuation -->
        AddCol1("&#8226;", "&bull;")    '  bullet = black small circle,U+2022 ISOpub
        AddCol1("&#8230;", "&hellip;")    '  horizontal ellipsis = three dot leader, U+2026 ISOpub
        AddCol1("&#8242;", "&prime;")    '  prime = minutes = feet, U+2032 ISOtech
        ' "&Prime;" is in set 2 because "&prime;" is in set 1.
        AddCol2("&#8243;", "&Prime;")    '  double prime = seconds = inches,U+2033 ISOtech
        AddCol1("&#8254;", "&oline;")    '  overline = spacing overscore,U+203E NEW
        AddCol1("&#8260;", "&frasl;")    '  fraction slash, U+2044 NEW
        '  <!-- Letterlike Symbols -->
        AddCol1("&#8472;", "&weierp;")    '  script capital P = power set= Weierstrass p, U+2118 ISOamso
        AddCol1("&#8465;", "&image;")    '  blackletter capital I = imaginary part, U+2111 ISOamso
        AddCol1("&#8476;", "&real;")    '  blackletter capital R = real part symbol, U+211C ISOamso
        AddCol1("&#8482;", "&trade;")    '  trade mark sign, U+2122 ISOnum
        AddCol1("&#8501;", "&alefsym;")    '  alef symbol = first transfinite cardinal, U+2135 NEW
        '  <!-- alef symbol is NOT the same as hebrew letter alef,
        '	U+05D0 although the same glyph could be used to depict both characters -->
        '  <!-- Arrows -->
        AddCol1("&#8592;", "&larr;")    '  leftwards arrow, U+2190 ISOnum
        AddCol1("&#8593;", "&uarr;")    '  upwards arrow, U+2191 ISOnum
        AddCol1("&#8594;", "&rarr;")    '  rightwards arrow, U+2192 ISOnum
        AddCol1("&#8595;", "&darr;")    '  downwards arrow, U+2193 ISOnum
        AddCol1("&#8596;", "&harr;")    '  left right arrow, U+2194 ISOamsa
        AddCol1("&#8629;", "&crarr;")    '  downwards arrow with corner leftwards = carriage return,U+21B5 NEW
        ' The double arrows are in set 2 because "&larr;", "&uarr;", "&rarr;", "&darr;" and
        ' "&harr;" are in set 1.
        AddCol2("&#8656;", "&lArr;")    '  leftwards double arrow, U+21D0 ISOtech
        '  <!-- ISO 10646 does not say that lArr is the same as the 'is implied by'
        'arrow but also does not have any other character for that function. So
        '? lArr can be used for 'is implied by' as ISOtech suggests -->
        AddCol2("&#8657;", "&uArr;")    '  upwards double arrow, U+21D1 ISOamsa
        AddCol2("&#8658;", "&rArr;")    '  rightwards double arrow,U+21D2 ISOtech
        '  <!-- ISO 10646 does not say this is the 'implies' character but does not
        '		have another character with this function so ? rArr can be used for
        '		'implies' as ISOtech suggests -->
        AddCol2("&#8659;", "&dArr;")    '  downwards double arrow, U+21D3 ISOamsa
        AddCol2("&#8660;", "&hArr;")    '  left right double arrow,U+21D4 ISOamsa
        '  <!-- Mathematical Operators -->
        AddCol1("&#8704;", "&forall;")    '  for all, U+2200 ISOtech
        AddCol1("&#8706;", "&part;")    '  partial differential, U+2202 ISOtech
        AddCol1("&#8707;", "&exist;")    '  there exists, U+2203 ISOtech
        AddCol1("&#8709;", "&empty;")    '  empty set = null set = diameter,U+2205 ISOamso
        AddCol1("&#8711;", "&nabla;")    '  nabla = backward difference,U+2207 ISOtech
        AddCol1("&#8712;", "&isin;")    '  element of, U+2208 ISOtech
        AddCol1("&#8713;", "&notin;")    '  not an element of, U+2209 ISOtech
        AddCol1("&#8715;", "&ni;")    '  contains as member, U+220B ISOtech
        '  <!-- should there be a more memorable name than 'ni'? -->
        AddCol1("&#8719;", "&prod;")    '  n-ary product = product sign,U+220F ISOamsb
        '  <!-- prod is NOT the same character as U+03A0 'greek capital letter pi'
        'though the same glyph might be used for both -->
        AddCol1("&#8721;", "&sum;")    '  n-ary summation, U+2211 ISOamsb
        '  <!-- sum is NOT the same character as U+03A3 'greek capital letter sigma'
        'though the same glyph might be used for both -->
        AddCol1("&#8722;", "&minus;")    '  minus sign, U+2212 ISOtech
        AddCol1("&#8727;", "&lowast;")    '  asterisk operator, U+2217 ISOtech
        AddCol1("&#8730;", "&radic;")    '  square root = radical sign,U+221A ISOtech
        AddCol1("&#8733;", "&prop;")    '  proportional to, U+221D ISOtech
        AddCol1("&#8734;", "&infin;")    '  infinity, U+221E ISOtech
        AddCol1("&#8736;", "&ang;")    '  angle, U+2220 ISOamso
        AddCol1("&#8743;", "&and;")    '  logical and = wedge, U+2227 ISOtech
        AddCol1("&#8744;", "&or;")    '  logical or = vee, U+2228 ISOtech
        AddCol1("&#8745;", "&cap;")    '  intersection = cap, U+2229 ISOtech
        AddCol1("&#8746;", "&cup;")    '  union = cup, U+222A ISOtech
        AddCol1("&#8747;", "&int;")    '  integral, U+222B ISOtech
        AddCol1("&#8756;", "&there4;")    '  therefore, U+2234 ISOtech
        AddCol1("&#8764;", "&sim;")    '  tilde operator = varies with = similar to,U+223C ISOtech
        '  <!-- tilde operator is NOT the same character as the tilde, U+007E,
        'although the same glyph might be used to represent both  -->
        AddCol1("&#8773;", "&cong;")    '  approximately equal to, U+2245 ISOtech
        AddCol1("&#8776;", "&asymp;")    '  almost equal to = asymptotic to,U+2248 ISOamsr
        AddCol1("&#8800;", "&ne;")    '  not equal to, U+2260 ISOtech
        AddCol1("&#8801;", "&equiv;")    '  identical to, U+2261 ISOtech
        AddCol1("&#8804;", "&le;")    '  less-than or equal to, U+2264 ISOtech
        AddCol1("&#8805;", "&ge;")    '  greater-than or equal to,U+2265 ISOtech
        AddCol1("&#8834;", "&sub;")    '  subset of, U+2282 ISOtech
        AddCol1("&#8835;", "&sup;")    '  superset of, U+2283 ISOtech
        '		4 <!-- note that nsup, 'not a superset of, U+2283' is not covered by the
        ' 5 Symbol font encoding and is not included. Should it be, for symmetry?
        '   It is in ISOamsn --> 
        AddCol1("&#8836;", "&nsub;")    '  not a subset of, U+2284 ISOamsn
        AddCol1("&#8838;", "&sube;")    '  subset of or equal to, U+2286ISOtech
        AddCol1("&#8839;", "&supe;")    '  superset of or equal to,U+2287 ISOtech
        AddCol1("&#8853;", "&oplus;")    '  circled plus = direct sum,U+2295 ISOamsb
        AddCol1("&#8855;", "&otimes;")    '  circled times = vector product,U+2297 ISOamsb
        AddCol2("&#8869;", "&perp;")    '  up tack = orthogonal to =perpendicular, U+22A5 ISOtech
        AddCol1("&#8901;", "&sdot;")    '  dot operator, U+22C5 ISOamsb
        '  <!-- dot operator is NOT the same character as U+00B7 middle dot -->
        '  <!-- Miscellaneous Technical -->
        AddCol1("&#8968;", "&lceil;")    '  left ceiling = apl upstile,U+2308 ISOamsc
        AddCol1("&#8969;", "&rceil;")    '  right ceiling, U+2309 ISOamsc
        AddCol1("&#8970;", "&lfloor;")    '  left floor = apl downstile,U+230A ISOamsc
        AddCol1("&#8971;", "&rfloor;")    '  right floor, U+230B ISOamsc
        AddCol1("&#9001;", "&lang;")    '  left-pointing angle bracket = bra,U+2329 ISOtech
        '  <!-- lang is NOT the same character as U+003C 'less than'
        'or U+2039 'single left-pointing angle quotation mark' -->
        AddCol1("&#9002;", "&rang;")    '  right-pointing angle bracket = ket,U+232A ISOtech
        '  <!-- rang is NOT the same character as U+003E 'greater than'
        'or U+203A 'single right-pointing angle quotation mark' -->
        '  <!-- Geometric Shapes -->
        AddCol1("&#9674;", "&loz;")    '  lozenge, U+25CA ISOpub
        '  <!-- Miscellaneous Symbols -->
        AddCol1("&#9824;", "&spades;")    '  black spade suit, U+2660 ISOpub
        '  <!-- black here seems to mean filled as opposed to hollow -->
        AddCol1("&#9827;", "&clubs;")    '  black club suit = shamrock,U+2663 ISOpub
        AddCol1("&#9829;", "&hearts;")    '  black heart suit = valentine,U+2665 ISOpub
        AddCol1("&#9830;", "&diams;")    '  black diamond suit, U+2666 ISOpub
        '  <!-- Latin Extended-A -->
        AddCol1("&#34;", "&quot;")    '  quotation mark = APL quote,U+0022 ISOnum
        AddCol1("&#38;", "&amp;")    '  ampersand, U+0026 ISOnum
        AddCol1("&#60;", "&lt;")    '  less-than sign, U+003C ISOnum
        AddCol1("&#62;", "&gt;")    '  greater-than sign, U+003E ISOnum
        AddCol1("&#338;", "&OElig;")    '  latin capital ligature OE,U+0152 ISOlat2
        ' Case twins: "&OElig;" in set 1 and "&oelig;" here. The same split applies to
        ' "&Scaron;"/"&scaron;" and "&Yuml;"/"&yuml;".
        AddCol2("&#339;", "&oelig;")    '  latin small ligature oe, U+0153 ISOlat2
        '  <!-- ligature is a misnomer, this is a separate character in some languages -->
        AddCol1("&#352;", "&Scaron;")    '  latin capital letter S with caron,U+0160 ISOlat2
        AddCol2("&#353;", "&scaron;")    '  latin small letter s with caron,U+0161 ISOlat2
        AddCol1("&#376;", "&Yuml;")    '  latin capital letter Y with diaeresis,U+0178 ISOlat2
        '  <!-- Spacing Modifier Letters -->
        AddCol1("&#710;", "&circ;")    '  modifier letter circumflex accent,U+02C6 ISOpub
        AddCol1("&#732;", "&tilde;")    '  small tilde, U+02DC ISOdia
        ' <!-- General Punctuation -->
        AddCol1("&#8194;", "&ensp;")    '  en space, U+2002 ISOpub
        AddCol1("&#8195;", "&emsp;")    '  em space, U+2003 ISOpub
        AddCol1("&#8201;", "&thinsp;")    '  thin space, U+2009 ISOpub
        AddCol1("&#8204;", "&zwnj;")    '  zero width non-joiner,U+200C NEW RFC 2070
        AddCol1("&#8205;", "&zwj;")    '  zero width joiner, U+200D NEW RFC 2070
        AddCol1("&#8206;", "&lrm;")    '  left-to-right mark, U+200E NEW RFC 2070
        AddCol1("&#8207;", "&rlm;")    '  right-to-left mark, U+200F NEW RFC 2070
        AddCol1("&#8211;", "&ndash;")    '  en dash, U+2013 ISOpub
        AddCol1("&#8212;", "&mdash;")    '  em dash, U+2014 ISOpub
        AddCol1("&#8216;", "&lsquo;")    '  left single quotation mark,U+2018 ISOnum
        AddCol1("&#8217;", "&rsquo;")    '  right single quotation mark,U+2019 ISOnum
        AddCol1("&#8218;", "&sbquo;")    '  single low-9 quotation mark, U+201A NEW
        AddCol1("&#8220;", "&ldquo;")    '  left double quotation mark,U+201C ISOnum
        AddCol1("&#8221;", "&rdquo;")    '  right double quotation mark,U+201D ISOnum
        AddCol1("&#8222;", "&bdquo;")    '  double low-9 quotation mark, U+201E NEW
        AddCol1("&#8224;", "&dagger;")    '  dagger, U+2020 ISOpub
        ' "&Dagger;" is in set 2 because "&dagger;" is in set 1.
        AddCol2("&#8225;", "&Dagger;")    '  double dagger, U+2021 ISOpub
        AddCol1("&#8240;", "&permil;")    '  per mille sign, U+2030 ISOtech
        AddCol1("&#8249;", "&lsaquo;")    '  single left-pointing angle quotation mark,U+2039 ISO proposed
        '  <!-- lsaquo is proposed but not yet ISO standardized -->
        AddCol1("&#8250;", "&rsaquo;")    '  single right-pointing angle quotation mark, U+203A ISO proposed
        '  <!-- rsaquo is proposed but not yet ISO standardized -->
    End Sub

    ''' <summary>
    ''' All lookup tables are filled here, once per instance.
    ''' </summary>
    Public Sub New()
        init()
    End Sub
End Class
