' Wraps the native Scintilla editor from SciLexer.dll as a Windows Forms control. If that library
' is missing from the startup folder, it acts instead as a plain white control that only keeps its
' text and read-only flag in fields. In native mode the constructor loads the library, creates the
' editor as a child window of this control, and fetches a direct pointer with one window message;
' all later calls go through SPerform with that pointer. Notifications about inserted or deleted
' text come back to WndProc and raise TextChanged. An application message filter sends mouse and
' key messages aimed at the child through this control's focus and key handling. Text passes both
' ways as NUL-terminated UTF-8 in unmanaged buffers, and the Initialized flag decides for each
' member whether it talks to the editor or to its own fields.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace Teldelix.UI
''' <summary>
''' The outer control is only a container: in native mode the editor lives in a child window sized
''' to its client area, and Text, Length, ReadOnly and Focused report the editor's state rather than
''' this control's.
''' </summary>
Public Class Scintilla
    Inherits Control

    ''' <summary>
    ''' Message numbers and flag values sent to or received from the editor, typed UInt32 so they
    ''' pass straight to SPerform and SlowPerform. Values for different purposes share numbers, e.g.
    ''' SCI_START and SCN_STYLENEEDED are both 2000, so a value only has meaning next to the message
    ''' it goes with.
    ''' </summary>
    Enum Constants As UInt32
        SCI_START = 2000
        SCI_OPTIONAL_START = 3000
        SCI_LEXER_START = 4000
        SCI_ADDTEXT = 2001
        SCI_ADDSTYLEDTEXT = 2002
        SCI_INSERTTEXT = 2003
        SCI_CLEARALL = 2004
        SCI_CLEARDOCUMENTSTYLE = 2005
        SCI_GETLENGTH = 2006
        SCI_GETCHARAT = 2007
        SCI_GETCURRENTPOS = 2008
        SCI_GETANCHOR = 2009
        SCI_GETSTYLEAT = 2010
        SCI_REDO = 2011
        SCI_SETUNDOCOLLECTION = 2012
        SCI_SELECTALL = 2013
        SCI_SETSAVEPOINT = 2014
        SCI_GETSTYLEDTEXT = 2015
        SCI_CANREDO = 2016
        SCI_MARKERLINEFROMHANDLE = 2017
        SCI_MARKERDELETEHANDLE = 2018
        SCI_GETUNDOCOLLECTION = 2019
        SCWS_INVISIBLE = 0
        SCWS_VISIBLEALWAYS = 1
        SCWS_VISIBLEAFTERINDENT = 2
        SCI_GETVIEWWS = 2020
        SCI_SETVIEWWS = 2021
        SCI_POSITIONFROMPOINT = 2022
        SCI_POSITIONFROMPOINTCLOSE = 2023
        SCI_GOTOLINE = 2024
        SCI_GOTOPOS = 2025
        SCI_SETANCHOR = 2026
        SCI_GETCURLINE = 2027
        SCI_GETENDSTYLED = 2028
        SC_EOL_CRLF = 0
        SC_EOL_CR = 1
        SC_EOL_LF = 2
        SCI_CONVERTEOLS = 2029
        SCI_GETEOLMODE = 2030
        SCI_SETEOLMODE = 2031
        SCI_STARTSTYLING = 2032
        SCI_SETSTYLING = 2033
        SCI_GETBUFFEREDDRAW = 2034
        SCI_SETBUFFEREDDRAW = 2035
        SCI_SETTABWIDTH = 2036
        SCI_GETTABWIDTH = 2121
        SC_CP_UTF8 = 65001
        SC_CP_DBCS = 1
        SCI_SETCODEPAGE = 2037
        SCI_SETUSEPALETTE = 2039
        ''' <summary>
        ''' Marker numbers run from 0 to this value; the folder markers below take the top seven of
        ''' them, 25 through 31.
        ''' </summary>
        MARKER_MAX = 31
        SC_MARK_CIRCLE = 0
        SC_MARK_ROUNDRECT = 1
        SC_MARK_ARROW = 2
        SC_MARK_SMALLRECT = 3
        SC_MARK_SHORTARROW = 4
        SC_MARK_EMPTY = 5
        SC_MARK_ARROWDOWN = 6
        SC_MARK_MINUS = 7
        SC_MARK_PLUS = 8
        SC_MARK_VLINE = 9
        SC_MARK_LCORNER = 10
        SC_MARK_TCORNER = 11
        SC_MARK_BOXPLUS = 12
        SC_MARK_BOXPLUSCONNECTED = 13
        SC_MARK_BOXMINUS = 14
        SC_MARK_BOXMINUSCONNECTED = 15
        SC_MARK_LCORNERCURVE = 16
        SC_MARK_TCORNERCURVE = 17
        SC_MARK_CIRCLEPLUS = 18
        SC_MARK_CIRCLEPLUSCONNECTED = 19
        SC_MARK_CIRCLEMINUS = 20
        SC_MARK_CIRCLEMINUSCONNECTED = 21
        SC_MARK_BACKGROUND = 22
        SC_MARK_DOTDOTDOT = 23
        SC_MARK_ARROWS = 24
        SC_MARK_PIXMAP = 25
        SC_MARK_FULLRECT = 26
        SC_MARK_CHARACTER = 10000
        SC_MARKNUM_FOLDEREND = 25
        SC_MARKNUM_FOLDEROPENMID = 26
        SC_MARKNUM_FOLDERMIDTAIL = 27
        SC_MARKNUM_FOLDERTAIL = 28
        SC_MARKNUM_FOLDERSUB = 29
        SC_MARKNUM_FOLDER = 30
        SC_MARKNUM_FOLDEROPEN = 31
        SCI_MARKERDEFINE = 2040
        SCI_MARKERSETFORE = 2041
        SCI_MARKERSETBACK = 2042
        SCI_MARKERADD = 2043
        SCI_MARKERDELETE = 2044
        SCI_MARKERDELETEALL = 2045
        SCI_MARKERGET = 2046
        SCI_MARKERNEXT = 2047
        SCI_MARKERPREVIOUS = 2048
        SCI_MARKERDEFINEPIXMAP = 2049
        SC_MARGIN_SYMBOL = 0
        SC_MARGIN_NUMBER = 1
        SCI_SETMARGINTYPEN = 2240
        SCI_GETMARGINTYPEN = 2241
        SCI_SETMARGINWIDTHN = 2242
        SCI_GETMARGINWIDTHN = 2243
        SCI_SETMARGINMASKN = 2244
        SCI_GETMARGINMASKN = 2245
        SCI_SETMARGINSENSITIVEN = 2246
        SCI_GETMARGINSENSITIVEN = 2247
        STYLE_DEFAULT = 32
        STYLE_LINENUMBER = 33
        STYLE_BRACELIGHT = 34
        STYLE_BRACEBAD = 35
        STYLE_CONTROLCHAR = 36
        STYLE_INDENTGUIDE = 37
        STYLE_LASTPREDEFINED = 39
        STYLE_MAX = 127
        SC_CHARSET_ANSI = 0
        SC_CHARSET_DEFAULT = 1
        SC_CHARSET_BALTIC = 186
        SC_CHARSET_CHINESEBIG5 = 136
        SC_CHARSET_EASTEUROPE = 238
        SC_CHARSET_GB2312 = 134
        SC_CHARSET_GREEK = 161
        SC_CHARSET_HANGUL = 129
        SC_CHARSET_MAC = 77
        SC_CHARSET_OEM = 255
        SC_CHARSET_RUSSIAN = 204
        SC_CHARSET_SHIFTJIS = 128
        SC_CHARSET_SYMBOL = 2
        SC_CHARSET_TURKISH = 162
        SC_CHARSET_JOHAB = 130
        SC_CHARSET_HEBREW = 177
        SC_CHARSET_ARABIC = 178
        SC_CHARSET_VIETNAMESE = 163
        SC_CHARSET_THAI = 222
        SC_CHARSET_8859_15 = 1000
        SCI_STYLECLEARALL = 2050
        SCI_STYLESETFORE = 2051
        SCI_STYLESETBACK = 2052
        SCI_STYLESETBOLD = 2053
        SCI_STYLESETITALIC = 2054
        SCI_STYLESETSIZE = 2055
        SCI_STYLESETFONT = 2056
        SCI_STYLESETEOLFILLED = 2057
        SCI_STYLERESETDEFAULT = 2058
        SCI_STYLESETUNDERLINE = 2059
        SC_CASE_MIXED = 0
        SC_CASE_UPPER = 1
        SC_CASE_LOWER = 2
        SCI_STYLESETCASE = 2060
        SCI_STYLESETCHARACTERSET = 2066
        SCI_STYLESETHOTSPOT = 2409
        SCI_SETSELFORE = 2067
        SCI_SETSELBACK = 2068
        SCI_SETCARETFORE = 2069
        SCI_ASSIGNCMDKEY = 2070
        SCI_CLEARCMDKEY = 2071
        SCI_CLEARALLCMDKEYS = 2072
        SCI_SETSTYLINGEX = 2073
        SCI_STYLESETVISIBLE = 2074
        SCI_GETCARETPERIOD = 2075
        SCI_SETCARETPERIOD = 2076
        SCI_SETWORDCHARS = 2077
        SCI_BEGINUNDOACTION = 2078
        SCI_ENDUNDOACTION = 2079
        INDIC_MAX = 7
        INDIC_PLAIN = 0
        INDIC_SQUIGGLE = 1
        INDIC_TT = 2
        INDIC_DIAGONAL = 3
        INDIC_STRIKE = 4
        INDIC_HIDDEN = 5
        INDIC_BOX = 6
        ''' <summary>
        ''' The three indicator masks are the single bits 32, 64 and 128; INDICS_MASK is their sum,
        ''' 224.
        ''' </summary>
        INDIC0_MASK = 32
        INDIC1_MASK = 64
        INDIC2_MASK = 128
        INDICS_MASK = 224
        SCI_INDICSETSTYLE = 2080
        SCI_INDICGETSTYLE = 2081
        SCI_INDICSETFORE = 2082
        SCI_INDICGETFORE = 2083
        SCI_SETWHITESPACEFORE = 2084
        SCI_SETWHITESPACEBACK = 2085
        SCI_SETSTYLEBITS = 2090
        SCI_GETSTYLEBITS = 2091
        SCI_SETLINESTATE = 2092
        SCI_GETLINESTATE = 2093
        SCI_GETMAXLINESTATE = 2094
        SCI_GETCARETLINEVISIBLE = 2095
        SCI_SETCARETLINEVISIBLE = 2096
        SCI_GETCARETLINEBACK = 2097
        SCI_SETCARETLINEBACK = 2098
        SCI_STYLESETCHANGEABLE = 2099
        SCI_AUTOCSHOW = 2100
        SCI_AUTOCCANCEL = 2101
        SCI_AUTOCACTIVE = 2102
        SCI_AUTOCPOSSTART = 2103
        SCI_AUTOCCOMPLETE = 2104
        SCI_AUTOCSTOPS = 2105
        SCI_AUTOCSETSEPARATOR = 2106
        SCI_AUTOCGETSEPARATOR = 2107
        SCI_AUTOCSELECT = 2108
        SCI_AUTOCSETCANCELATSTART = 2110
        SCI_AUTOCGETCANCELATSTART = 2111
        SCI_AUTOCSETFILLUPS = 2112
        SCI_AUTOCSETCHOOSESINGLE = 2113
        SCI_AUTOCGETCHOOSESINGLE = 2114
        SCI_AUTOCSETIGNORECASE = 2115
        SCI_AUTOCGETIGNORECASE = 2116
        SCI_USERLISTSHOW = 2117
        SCI_AUTOCSETAUTOHIDE = 2118
        SCI_AUTOCGETAUTOHIDE = 2119
        SCI_AUTOCSETDROPRESTOFWORD = 2270
        SCI_AUTOCGETDROPRESTOFWORD = 2271
        SCI_REGISTERIMAGE = 2405
        SCI_CLEARREGISTEREDIMAGES = 2408
        SCI_AUTOCGETTYPESEPARATOR = 2285
        SCI_AUTOCSETTYPESEPARATOR = 2286
        SCI_AUTOCSETMAXWIDTH = 2208
        SCI_AUTOCGETMAXWIDTH = 2209
        SCI_AUTOCSETMAXHEIGHT = 2210
        SCI_AUTOCGETMAXHEIGHT = 2211
        SCI_SETINDENT = 2122
        SCI_GETINDENT = 2123
        SCI_SETUSETABS = 2124
        SCI_GETUSETABS = 2125
        SCI_SETLINEINDENTATION = 2126
        SCI_GETLINEINDENTATION = 2127
        SCI_GETLINEINDENTPOSITION = 2128
        SCI_GETCOLUMN = 2129
        SCI_SETHSCROLLBAR = 2130
        SCI_GETHSCROLLBAR = 2131
        SCI_SETINDENTATIONGUIDES = 2132
        SCI_GETINDENTATIONGUIDES = 2133
        SCI_SETHIGHLIGHTGUIDE = 2134
        SCI_GETHIGHLIGHTGUIDE = 2135
        SCI_GETLINEENDPOSITION = 2136
        SCI_GETCODEPAGE = 2137
        SCI_GETCARETFORE = 2138
        SCI_GETUSEPALETTE = 2139
        SCI_GETREADONLY = 2140
        SCI_SETCURRENTPOS = 2141
        SCI_SETSELECTIONSTART = 2142
        SCI_GETSELECTIONSTART = 2143
        SCI_SETSELECTIONEND = 2144
        SCI_GETSELECTIONEND = 2145
        SCI_SETPRINTMAGNIFICATION = 2146
        SCI_GETPRINTMAGNIFICATION = 2147
        SC_PRINT_NORMAL = 0
        SC_PRINT_INVERTLIGHT = 1
        SC_PRINT_BLACKONWHITE = 2
        SC_PRINT_COLOURONWHITE = 3
        SC_PRINT_COLOURONWHITEDEFAULTBG = 4
        SCI_SETPRINTCOLOURMODE = 2148
        SCI_GETPRINTCOLOURMODE = 2149
        SCFIND_WHOLEWORD = 2
        SCFIND_MATCHCASE = 4
        SCFIND_WORDSTART = 1048576
        SCFIND_REGEXP = 2097152
        SCFIND_POSIX = 4194304
        SCI_FINDTEXT = 2150
        SCI_FORMATRANGE = 2151
        SCI_GETFIRSTVISIBLELINE = 2152
        SCI_GETLINE = 2153
        SCI_GETLINECOUNT = 2154
        SCI_SETMARGINLEFT = 2155
        SCI_GETMARGINLEFT = 2156
        SCI_SETMARGINRIGHT = 2157
        SCI_GETMARGINRIGHT = 2158
        SCI_GETMODIFY = 2159
        SCI_SETSEL = 2160
        SCI_GETSELTEXT = 2161
        SCI_GETTEXTRANGE = 2162
        SCI_HIDESELECTION = 2163
        SCI_POINTXFROMPOSITION = 2164
        SCI_POINTYFROMPOSITION = 2165
        SCI_LINEFROMPOSITION = 2166
        SCI_POSITIONFROMLINE = 2167
        SCI_LINESCROLL = 2168
        SCI_SCROLLCARET = 2169
        SCI_REPLACESEL = 2170
        SCI_SETREADONLY = 2171
        SCI_NULL = 2172
        SCI_CANPASTE = 2173
        SCI_CANUNDO = 2174
        SCI_EMPTYUNDOBUFFER = 2175
        SCI_UNDO = 2176
        SCI_CUT = 2177
        SCI_COPY = 2178
        SCI_PASTE = 2179
        SCI_CLEAR = 2180
        SCI_SETTEXT = 2181
        SCI_GETTEXT = 2182
        SCI_GETTEXTLENGTH = 2183
        SCI_GETDIRECTFUNCTION = 2184
        SCI_GETDIRECTPOINTER = 2185
        SCI_SETOVERTYPE = 2186
        SCI_GETOVERTYPE = 2187
        SCI_SETCARETWIDTH = 2188
        SCI_GETCARETWIDTH = 2189
        SCI_SETTARGETSTART = 2190
        SCI_GETTARGETSTART = 2191
        SCI_SETTARGETEND = 2192
        SCI_GETTARGETEND = 2193
        SCI_REPLACETARGET = 2194
        SCI_REPLACETARGETRE = 2195
        SCI_SEARCHINTARGET = 2197
        SCI_SETSEARCHFLAGS = 2198
        SCI_GETSEARCHFLAGS = 2199
        SCI_CALLTIPSHOW = 2200
        SCI_CALLTIPCANCEL = 2201
        SCI_CALLTIPACTIVE = 2202
        SCI_CALLTIPPOSSTART = 2203
        SCI_CALLTIPSETHLT = 2204
        SCI_CALLTIPSETBACK = 2205
        SCI_CALLTIPSETFORE = 2206
        SCI_CALLTIPSETFOREHLT = 2207
        SCI_VISIBLEFROMDOCLINE = 2220
        SCI_DOCLINEFROMVISIBLE = 2221
        SCI_WRAPCOUNT = 2235
        ''' <summary>
        ''' Fold levels pack a number and flags into one value: SC_FOLDLEVELNUMBERMASK (4095) keeps
        ''' the low twelve bits, where the base level 1024 sits, and the flags start at 4096. For
        ''' example 1024 Or 8192 reads back as level 1024 with the header flag set.
        ''' </summary>
        SC_FOLDLEVELBASE = 1024
        SC_FOLDLEVELWHITEFLAG = 4096
        SC_FOLDLEVELHEADERFLAG = 8192
        SC_FOLDLEVELBOXHEADERFLAG = 16384
        SC_FOLDLEVELBOXFOOTERFLAG = 32768
        SC_FOLDLEVELCONTRACTED = 65536
        SC_FOLDLEVELUNINDENT = 131072
        SC_FOLDLEVELNUMBERMASK = 4095
        SCI_SETFOLDLEVEL = 2222
        SCI_GETFOLDLEVEL = 2223
        SCI_GETLASTCHILD = 2224
        SCI_GETFOLDPARENT = 2225
        SCI_SHOWLINES = 2226
        SCI_HIDELINES = 2227
        SCI_GETLINEVISIBLE = 2228
        SCI_SETFOLDEXPANDED = 2229
        SCI_GETFOLDEXPANDED = 2230
        SCI_TOGGLEFOLD = 2231
        SCI_ENSUREVISIBLE = 2232
        SC_FOLDFLAG_LINEBEFORE_EXPANDED = 2
        SC_FOLDFLAG_LINEBEFORE_CONTRACTED = 4
        SC_FOLDFLAG_LINEAFTER_EXPANDED = 8
        SC_FOLDFLAG_LINEAFTER_CONTRACTED = 16
        SC_FOLDFLAG_LEVELNUMBERS = 64
        SC_FOLDFLAG_BOX = 1
        SCI_SETFOLDFLAGS = 2233
        SCI_ENSUREVISIBLEENFORCEPOLICY = 2234
        SCI_SETTABINDENTS = 2260
        SCI_GETTABINDENTS = 2261
        SCI_SETBACKSPACEUNINDENTS = 2262
        SCI_GETBACKSPACEUNINDENTS = 2263
        SC_TIME_FOREVER = 10000000
        SCI_SETMOUSEDWELLTIME = 2264
        SCI_GETMOUSEDWELLTIME = 2265
        SCI_WORDSTARTPOSITION = 2266
        SCI_WORDENDPOSITION = 2267
        SC_WRAP_NONE = 0
        SC_WRAP_WORD = 1
        SC_WRAP_CHAR = 2
        SCI_SETWRAPMODE = 2268
        SCI_GETWRAPMODE = 2269
        SC_WRAPVISUALFLAG_NONE = 0
        SC_WRAPVISUALFLAG_END = 1
        SC_WRAPVISUALFLAG_START = 2
        SCI_SETWRAPVISUALFLAGS = 2460
        SCI_GETWRAPVISUALFLAGS = 2461
        SC_WRAPVISUALFLAGLOC_DEFAULT = 0
        SC_WRAPVISUALFLAGLOC_END_BY_TEXT = 1
        SC_WRAPVISUALFLAGLOC_START_BY_TEXT = 2
        SCI_SETWRAPVISUALFLAGSLOCATION = 2462
        SCI_GETWRAPVISUALFLAGSLOCATION = 2463
        SCI_SETWRAPSTARTINDENT = 2464
        SCI_GETWRAPSTARTINDENT = 2465
        SC_CACHE_NONE = 0
        SC_CACHE_CARET = 1
        SC_CACHE_PAGE = 2
        SC_CACHE_DOCUMENT = 3
        SCI_SETLAYOUTCACHE = 2272
        SCI_GETLAYOUTCACHE = 2273
        SCI_SETSCROLLWIDTH = 2274
        SCI_GETSCROLLWIDTH = 2275
        SCI_TEXTWIDTH = 2276
        SCI_SETENDATLASTLINE = 2277
        SCI_GETENDATLASTLINE = 2278
        SCI_TEXTHEIGHT = 2279
        SCI_SETVSCROLLBAR = 2280
        SCI_GETVSCROLLBAR = 2281
        SCI_APPENDTEXT = 2282
        SCI_GETTWOPHASEDRAW = 2283
        SCI_SETTWOPHASEDRAW = 2284
        SCI_TARGETFROMSELECTION = 2287
        SCI_LINESJOIN = 2288
        SCI_LINESSPLIT = 2289
        SCI_SETFOLDMARGINCOLOUR = 2290
        SCI_SETFOLDMARGINHICOLOUR = 2291
        SCI_LINEDOWN = 2300
        SCI_LINEDOWNEXTEND = 2301
        SCI_LINEUP = 2302
        SCI_LINEUPEXTEND = 2303
        SCI_CHARLEFT = 2304
        SCI_CHARLEFTEXTEND = 2305
        SCI_CHARRIGHT = 2306
        SCI_CHARRIGHTEXTEND = 2307
        SCI_WORDLEFT = 2308
        SCI_WORDLEFTEXTEND = 2309
        SCI_WORDRIGHT = 2310
        SCI_WORDRIGHTEXTEND = 2311
        SCI_HOME = 2312
        SCI_HOMEEXTEND = 2313
        SCI_LINEEND = 2314
        SCI_LINEENDEXTEND = 2315
        SCI_DOCUMENTSTART = 2316
        SCI_DOCUMENTSTARTEXTEND = 2317
        SCI_DOCUMENTEND = 2318
        SCI_DOCUMENTENDEXTEND = 2319
        SCI_PAGEUP = 2320
        SCI_PAGEUPEXTEND = 2321
        SCI_PAGEDOWN = 2322
        SCI_PAGEDOWNEXTEND = 2323
        SCI_EDITTOGGLEOVERTYPE = 2324
        SCI_CANCEL = 2325
        SCI_DELETEBACK = 2326
        SCI_TAB = 2327
        SCI_BACKTAB = 2328
        SCI_NEWLINE = 2329
        SCI_FORMFEED = 2330
        SCI_VCHOME = 2331
        SCI_VCHOMEEXTEND = 2332
        SCI_ZOOMIN = 2333
        SCI_ZOOMOUT = 2334
        SCI_DELWORDLEFT = 2335
        SCI_DELWORDRIGHT = 2336
        SCI_LINECUT = 2337
        SCI_LINEDELETE = 2338
        SCI_LINETRANSPOSE = 2339
        SCI_LINEDUPLICATE = 2404
        SCI_LOWERCASE = 2340
        SCI_UPPERCASE = 2341
        SCI_LINESCROLLDOWN = 2342
        SCI_LINESCROLLUP = 2343
        SCI_DELETEBACKNOTLINE = 2344
        SCI_HOMEDISPLAY = 2345
        SCI_HOMEDISPLAYEXTEND = 2346
        SCI_LINEENDDISPLAY = 2347
        SCI_LINEENDDISPLAYEXTEND = 2348
        SCI_HOMEWRAP = 2349
        SCI_HOMEWRAPEXTEND = 2450
        SCI_LINEENDWRAP = 2451
        SCI_LINEENDWRAPEXTEND = 2452
        SCI_VCHOMEWRAP = 2453
        SCI_VCHOMEWRAPEXTEND = 2454
        SCI_LINECOPY = 2455
        SCI_MOVECARETINSIDEVIEW = 2401
        SCI_LINELENGTH = 2350
        SCI_BRACEHIGHLIGHT = 2351
        SCI_BRACEBADLIGHT = 2352
        SCI_BRACEMATCH = 2353
        SCI_GETVIEWEOL = 2355
        SCI_SETVIEWEOL = 2356
        SCI_GETDOCPOINTER = 2357
        SCI_SETDOCPOINTER = 2358
        SCI_SETMODEVENTMASK = 2359
        EDGE_NONE = 0
        EDGE_LINE = 1
        EDGE_BACKGROUND = 2
        SCI_GETEDGECOLUMN = 2360
        SCI_SETEDGECOLUMN = 2361
        SCI_GETEDGEMODE = 2362
        SCI_SETEDGEMODE = 2363
        SCI_GETEDGECOLOUR = 2364
        SCI_SETEDGECOLOUR = 2365
        SCI_SEARCHANCHOR = 2366
        SCI_SEARCHNEXT = 2367
        SCI_SEARCHPREV = 2368
        SCI_LINESONSCREEN = 2370
        SCI_USEPOPUP = 2371
        SCI_SELECTIONISRECTANGLE = 2372
        SCI_SETZOOM = 2373
        SCI_GETZOOM = 2374
        SCI_CREATEDOCUMENT = 2375
        SCI_ADDREFDOCUMENT = 2376
        SCI_RELEASEDOCUMENT = 2377
        SCI_GETMODEVENTMASK = 2378
        SCI_SETFOCUS = 2380
        SCI_GETFOCUS = 2381
        SCI_SETSTATUS = 2382
        SCI_GETSTATUS = 2383
        SCI_SETMOUSEDOWNCAPTURES = 2384
        SCI_GETMOUSEDOWNCAPTURES = 2385
        SC_CURSORWAIT = 4
        SCI_SETCURSOR = 2386
        SCI_GETCURSOR = 2387
        SCI_SETCONTROLCHARSYMBOL = 2388
        SCI_GETCONTROLCHARSYMBOL = 2389
        SCI_WORDPARTLEFT = 2390
        SCI_WORDPARTLEFTEXTEND = 2391
        SCI_WORDPARTRIGHT = 2392
        SCI_WORDPARTRIGHTEXTEND = 2393
        VISIBLE_SLOP = 1
        VISIBLE_STRICT = 4
        SCI_SETVISIBLEPOLICY = 2394
        SCI_DELLINELEFT = 2395
        SCI_DELLINERIGHT = 2396
        SCI_SETXOFFSET = 2397
        SCI_GETXOFFSET = 2398
        SCI_CHOOSECARETX = 2399
        SCI_GRABFOCUS = 2400
        CARET_SLOP = 1
        CARET_STRICT = 4
        CARET_JUMPS = 16
        CARET_EVEN = 8
        SCI_SETXCARETPOLICY = 2402
        SCI_SETYCARETPOLICY = 2403
        SCI_SETPRINTWRAPMODE = 2406
        SCI_GETPRINTWRAPMODE = 2407
        SCI_SETHOTSPOTACTIVEFORE = 2410
        SCI_SETHOTSPOTACTIVEBACK = 2411
        SCI_SETHOTSPOTACTIVEUNDERLINE = 2412
        SCI_SETHOTSPOTSINGLELINE = 2421
        SCI_PARADOWN = 2413
        SCI_PARADOWNEXTEND = 2414
        SCI_PARAUP = 2415
        SCI_PARAUPEXTEND = 2416
        SCI_POSITIONBEFORE = 2417
        SCI_POSITIONAFTER = 2418
        SCI_COPYRANGE = 2419
        SCI_COPYTEXT = 2420
        SC_SEL_STREAM = 0
        SC_SEL_RECTANGLE = 1
        SC_SEL_LINES = 2
        SCI_SETSELECTIONMODE = 2422
        SCI_GETSELECTIONMODE = 2423
        SCI_GETLINESELSTARTPOSITION = 2424
        SCI_GETLINESELENDPOSITION = 2425
        SCI_LINEDOWNRECTEXTEND = 2426
        SCI_LINEUPRECTEXTEND = 2427
        SCI_CHARLEFTRECTEXTEND = 2428
        SCI_CHARRIGHTRECTEXTEND = 2429
        SCI_HOMERECTEXTEND = 2430
        SCI_VCHOMERECTEXTEND = 2431
        SCI_LINEENDRECTEXTEND = 2432
        SCI_PAGEUPRECTEXTEND = 2433
        SCI_PAGEDOWNRECTEXTEND = 2434
        SCI_STUTTEREDPAGEUP = 2435
        SCI_STUTTEREDPAGEUPEXTEND = 2436
        SCI_STUTTEREDPAGEDOWN = 2437
        SCI_STUTTEREDPAGEDOWNEXTEND = 2438
        SCI_WORDLEFTEND = 2439
        SCI_WORDLEFTENDEXTEND = 2440
        SCI_WORDRIGHTEND = 2441
        SCI_WORDRIGHTENDEXTEND = 2442
        SCI_SETWHITESPACECHARS = 2443
        SCI_SETCHARSDEFAULT = 2444
        SCI_AUTOCGETCURRENT = 2445
        SCI_ALLOCATE = 2446
        SCI_TARGETASUTF8 = 2447
        SCI_SETLENGTHFORENCODE = 2448
        SCI_ENCODEDFROMUTF8 = 2449
        SCI_FINDCOLUMN = 2456
        SCI_GETCARETSTICKY = 2457
        SCI_SETCARETSTICKY = 2458
        SCI_TOGGLECARETSTICKY = 2459
        SCI_STARTRECORD = 3001
        SCI_STOPRECORD = 3002
        SCI_SETLEXER = 4001
        SCI_GETLEXER = 4002
        SCI_COLOURISE = 4003
        SCI_SETPROPERTY = 4004
        KEYWORDSET_MAX = 8
        SCI_SETKEYWORDS = 4005
        SCI_SETLEXERLANGUAGE = 4006
        SCI_LOADLEXERLIBRARY = 4007
        SCI_GETPROPERTY = 4008
        SCI_GETPROPERTYEXPANDED = 4009
        SCI_GETPROPERTYINT = 4010
        ''' <summary>
        ''' Modification flags are single bits from 1 to 4096; SC_MODEVENTMASKALL, 8191, is all
        ''' thirteen of them together. The constructor enables only the first two.
        ''' </summary>
        SC_MOD_INSERTTEXT = 1
        SC_MOD_DELETETEXT = 2
        SC_MOD_CHANGESTYLE = 4
        SC_MOD_CHANGEFOLD = 8
        SC_PERFORMED_USER = 16
        SC_PERFORMED_UNDO = 32
        SC_PERFORMED_REDO = 64
        SC_MULTISTEPUNDOREDO = 128
        SC_LASTSTEPINUNDOREDO = 256
        SC_MOD_CHANGEMARKER = 512
        SC_MOD_BEFOREINSERT = 1024
        SC_MOD_BEFOREDELETE = 2048
        SC_MULTILINEUNDOREDO = 4096
        SC_MODEVENTMASKALL = 8191
        SCEN_CHANGE = 768
        SCEN_SETFOCUS = 512
        SCEN_KILLFOCUS = 256
        SCK_DOWN = 300
        SCK_UP = 301
        SCK_LEFT = 302
        SCK_RIGHT = 303
        SCK_HOME = 304
        SCK_END = 305
        SCK_PRIOR = 306
        SCK_NEXT = 307
        SCK_DELETE = 308
        SCK_INSERT = 309
        SCK_ESCAPE = 7
        SCK_BACK = 8
        SCK_TAB = 9
        SCK_RETURN = 13
        SCK_ADD = 310
        SCK_SUBTRACT = 311
        SCK_DIVIDE = 312
        SCMOD_SHIFT = 1
        SCMOD_CTRL = 2
        SCMOD_ALT = 4
        ''' <summary>
        ''' Notification codes the editor reports; they reuse the numbers from 2000 onward that the
        ''' message range above also uses.
        ''' </summary>
        SCN_STYLENEEDED = 2000
        SCN_CHARADDED = 2001
        SCN_SAVEPOINTREACHED = 2002
        SCN_SAVEPOINTLEFT = 2003
        SCN_MODIFYATTEMPTRO = 2004
        SCN_KEY = 2005
        SCN_DOUBLECLICK = 2006
        SCN_UPDATEUI = 2007
        SCN_MODIFIED = 2008
        SCN_MACRORECORD = 2009
        SCN_MARGINCLICK = 2010
        SCN_NEEDSHOWN = 2011
        SCN_PAINTED = 2013
        SCN_USERLISTSELECTION = 2014
        SCN_URIDROPPED = 2015
        SCN_DWELLSTART = 2016
        SCN_DWELLEND = 2017
        SCN_ZOOM = 2018
        SCN_HOTSPOTCLICK = 2019
        SCN_HOTSPOTDOUBLECLICK = 2020
        SCN_CALLTIPCLICK = 2021
        SCN_AUTOCSELECTION = 2022
    End Enum

    ''' <summary>
    ''' Read from a notification's LParam with Marshal.PtrToStructure, so field order and sizes must
    ''' match the editor's native record; structure fields are laid out sequentially by default. The
    ''' header comes first, which lets WndProc read just the header from the same pointer before
    ''' reading the whole record.
    ''' </summary>
    Structure SCNotification
        Public nmhdr As NotifyHeader
        Public position As Integer
        Public ch As Integer
        Public modifiers As Integer
        Public modificationType As Integer
        Public text As IntPtr
        Public length As Integer
        Public linesAdded As Integer
        Public message As Integer
        Public wParam As IntPtr
        Public lParam As IntPtr
        Public line As Integer
        Public foldLevelNow As Integer
        Public foldLevelPrev As Integer
        Public margin As Integer
        Public listType As Integer
        Public x As Integer
        Public y As Integer
    End Structure

    ''' <summary>
    ''' Common header at the start of each notification; hwndFrom identifies the sending window and
    ''' is what WndProc checks.
    ''' </summary>
    Structure NotifyHeader
        Public hwndFrom As IntPtr
        Public idFrom As UInt32
        Public code As UInt32
    End Structure

#Region " Windows Forms Designer Generated Code "

    ''' <summary>
    ''' The order of native setup matters. The library must be loaded before CreateWindowEx can find
    ''' the "Scintilla" window class. The window must exist before SlowPerform can ask it for the
    ''' direct pointer, and that pointer must be stored before any SPerform call. Initialized is set
    ''' only after every step above it has run.
    ''' </summary>
    Public Sub New()
        Dim DllPath As String

        DllPath = CommonDirs.Startup & "SciLexer.dll"

        ' The file check fixes the mode for the control's whole life: without the file no native
        ' window is made, Initialized stays False and every property works on the stored fields.
        If IO.File.Exists(DllPath) Then
            ' The native window paints itself, so user painting and the standard click handling of
            ' this control are turned off.
            Me.SetStyle(ControlStyles.UserPaint, False)
            Me.SetStyle(ControlStyles.UseTextForAccessibility, False)
            Me.SetStyle(ControlStyles.StandardClick Or ControlStyles.StandardDoubleClick, False)

            ' Load "SciLexer.DLL"
            LoadLibrary("SciLexer.dll")

            ' Create a Scintilla control
            ScintillaHandle = CreateWindowEx(0, "Scintilla", "", WS_CHILD Or WS_TABSTOP Or WS_VISIBLE, 0, 0, Me.Width, Me.Height, Me.Handle, 0, IntPtr.Zero, Nothing)

            ' The only call made through SendMessage; the value it returns is kept and passed to
            ' every later SPerform.
            DirectPointer = CInt(SlowPerform(Constants.SCI_GETDIRECTPOINTER, 0, 0))

            ' Setting the code page to UTF-8 is what lets Text and Length convert with
            ' Encoding.UTF8.
            SPerform(Constants.SCI_SETCODEPAGE, Constants.SC_CP_UTF8, 0) ' Use UTF-8
            ' WndProc relies on these two bits to raise TextChanged.
            SPerform(Constants.SCI_SETMODEVENTMASK, Constants.SC_MOD_INSERTTEXT Or Constants.SC_MOD_DELETETEXT, 0) ' Notify on text insert and delete

            ' The filter sees messages for the whole application; MessageCallback picks out those
            ' addressed to the editor window so this control's focus and key handling still take
            ' place while the child receives the input.
            Filter = New MessageFiler(AddressOf MessageCallback)
            Application.AddMessageFilter(Filter)

            Initialized = True
        Else
            ' Fallback look only; Initialized stays False and no filter is added, so Filter
            ' remains Nothing.
            Me.BackColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Notifications from the child arrive here because this control is its parent. A message
    ''' counts only if its header names the editor window, which keeps notifications from any other
    ''' child out.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = &H4E Then
            Dim hdr As Scintilla.NotifyHeader = CType(Marshal.PtrToStructure(m.LParam, GetType(Scintilla.NotifyHeader)), Scintilla.NotifyHeader)
            If hdr.hwndFrom = ScintillaHandle Then
                Dim scn As SCNotification = CType(Marshal.PtrToStructure(m.LParam, GetType(Scintilla.SCNotification)), Scintilla.SCNotification)
                ' The same bits enabled by the mask in the constructor. Other modification kinds
                ' do not raise TextChanged. Handlers receive Nothing as their EventArgs.
                If (scn.modificationType And Constants.SC_MOD_INSERTTEXT) = Constants.SC_MOD_INSERTTEXT OrElse (scn.modificationType And Constants.SC_MOD_DELETETEXT) = Constants.SC_MOD_DELETETEXT Then
                    OnTextChanged(Nothing)
                End If
            End If
        End If

        ' Every message, notification or not, still reaches the base handler.
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Runs for filtered messages of the whole application but acts only on those for the editor
    ''' window. Key messages are handed to Control.ProcessKeyMessage through reflection, since that
    ''' method is not public, so this control's own key processing, including its KeyDown, KeyPress
    ''' and KeyUp events, runs as if the key had been sent to this control.
    ''' </summary>
    Private Sub MessageCallback(ByRef m As System.Windows.Forms.Message, ByRef cancel As Boolean)
        If m.HWnd = ScintillaHandle Then
            Select Case m.Msg
                Case &H201, &H204  'WM_LBUTTONDOWN, WM_RBUTTONDOWN
                    ' Focused reports the editor's own focus flag, so a click the editor handles
                    ' itself still makes this control the form's active control, which brings this
                    ' control's focus handling into play.
                    If Not Me.Focused Then
                        Me.FindForm.ActiveControl = Me
                    End If
                Case &H100, &H101, &H102, &H104, &H105  'KEYDOWN, KEYUP, UNICHAR/CHAR, SYSKEYDOWN, SYSKEYUP
                    Dim flags As System.Reflection.BindingFlags = Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                    Dim args(0) As Object
                    args(0) = m
                    ' A True result means the key was processed on the managed side; cancel is set
                    ' only then and is otherwise left as it came in.
                    If CType(GetType(Windows.Forms.Control).InvokeMember("ProcessKeyMessage", flags, Nothing, Me, args), Boolean) Then
                        cancel = True
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Makes navigation keys reach the editor instead of moving focus between controls. With Alt
    ''' held nothing is claimed here. Tab is claimed only without Control: Keys.Tab Or Keys.Shift
    ''' has no Control bit and returns True, so Shift+Tab goes to the editor, while Keys.Tab Or
    ''' Keys.Control returns False and still leaves it. Other keys fall back to the base rule.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If (keyData And Keys.Alt) <> Keys.Alt Then
            Select Case (keyData And Keys.KeyCode)
                Case Keys.Prior, Keys.Next, Keys.End, Keys.Home, Keys.Left, Keys.Up, Keys.Right, Keys.Down
                    Return True
                Case Keys.Tab
                    Return (keyData And Keys.Control) = 0
            End Select
        End If

        Return MyBase.IsInputKey(keyData)
    End Function

    ''' <summary>
    ''' Keeps the native child filling the client rectangle; the base handler runs first, and in
    ''' fallback mode there is no child to move.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        If Initialized Then
            SetWindowPos(ScintillaHandle, 0, Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width, Me.ClientRectangle.Height, 0)
        End If
    End Sub

    ''' <summary>
    ''' Reads the editor's internal focus flag, which SetScintillaFocus sets; always False in
    ''' fallback mode.
    ''' </summary>
    Private Function GetScintillaFocus() As Boolean
        If Initialized Then
            Return (SPerform(Constants.SCI_GETFOCUS, 0, 0) <> 0)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sends 1 or 0 to the editor and does nothing in fallback mode, so OnLostFocus can call it
    ''' without its own check.
    ''' </summary>
    Private Sub SetScintillaFocus(ByVal focus As Boolean)
        If Initialized Then
            If focus Then
                SPerform(Constants.SCI_SETFOCUS, 1, 0)
            Else
                SPerform(Constants.SCI_SETFOCUS, 0, 0)
            End If
        End If
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        If Initialized Then
            ' Moves Win32 focus to the child window and sets the editor's focus flag from the
            ' result: True only when SetFocus returns a non-zero handle.
            SetScintillaFocus(SetFocus(ScintillaHandle) <> IntPtr.Zero)
        End If
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        SetScintillaFocus(False)
        MyBase.OnLostFocus(e)
    End Sub

    ''' <summary>
    ''' Focus state comes from the editor's flag rather than from this control's window;
    ''' MessageCallback relies on this when deciding whether a click must activate the control.
    ''' </summary>
    Public Overrides ReadOnly Property Focused() As Boolean
        Get
            Return GetScintillaFocus()
        End Get
    End Property

    ''' <summary>
    ''' Written by the setter in both modes, but only the fallback getter reads it.
    ''' </summary>
    Private ReadOnlyValue As Boolean

    ''' <summary>
    ''' The setter always stores the value and, in native mode, also sends it; the getter prefers
    ''' the editor's answer whenever the editor exists.
    ''' </summary>
    <DefaultValue(False)> <Category("Scintilla")> _
    Public Property [ReadOnly]() As Boolean
        Get
            If Initialized Then
                Return (SPerform(Constants.SCI_GETREADONLY, 0, 0) <> 0)
            End If
            Return ReadOnlyValue
        End Get
        Set(ByVal Value As Boolean)
            ReadOnlyValue = Value
            If Initialized Then
                If Value Then
                    SPerform(Constants.SCI_SETREADONLY, 1, 0)
                Else
                    SPerform(Constants.SCI_SETREADONLY, 0, 0)
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property Length() As Integer
        Get
            ' The result is a byte count in the UTF-8 code page set at construction, not a count
            ' of .NET Chars. In fallback mode the kept text is counted the same way.
            If Initialized Then
                Return CInt(SPerform(Constants.SCI_GETLENGTH, 0, 0))
            End If
            ' If(TextValue, "") covers the setter having stored Nothing, which gives 0.
            Return System.Text.Encoding.UTF8.GetByteCount(If(TextValue, ""))
        End Get
    End Property

    ''' <summary>
    ''' Last value given to the Text setter, kept in both modes and possibly Nothing; only fallback
    ''' reads return it.
    ''' </summary>
    Private TextValue As String = ""

    Public Overrides Property Text() As String
        Get
            If Initialized Then
                ' New Byte(Length) makes Length + 1 bytes, leaving room for the NUL that
                ' SCI_GETTEXT writes after the text. For example "é" is two UTF-8 bytes, so Length
                ' is 2, the buffer 3, and the editor fills two text bytes and a NUL.
                Dim utf8Buffer() As Byte = New Byte(Length) {}

                Dim iPtr As IntPtr = Marshal.AllocHGlobal(utf8Buffer.Length)
                ' wParam is the buffer size including the NUL, which caps how many bytes the
                ' editor writes.
                SPerform(Constants.SCI_GETTEXT, CUInt(utf8Buffer.Length), CUInt(CInt(iPtr)))
                Marshal.Copy(iPtr, utf8Buffer, 0, utf8Buffer.Length)
                Marshal.FreeHGlobal(iPtr)

                ' The final NUL byte is left out of the decoded string, so for "é" only the first
                ' two bytes are decoded.
                Return System.Text.Encoding.UTF8.GetString(utf8Buffer, 0, utf8Buffer.Length - 1)
            End If
            Return TextValue
        End Get
        Set(ByVal Value As String)
            ' Stored before the Nothing check, so TextValue can hold Nothing while the editor
            ' receives an empty string.
            TextValue = Value
            If Initialized Then
                If Value Is Nothing Then
                    Value = ""
                End If

                ' The appended Chr(0) becomes the terminating NUL byte; SCI_SETTEXT takes only the
                ' text pointer in lParam and reads up to that NUL, so wParam is 0.
                Dim utf8Buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(Value & Chr(0))

                Dim iPtr As IntPtr = Marshal.AllocHGlobal(utf8Buffer.Length)
                Marshal.Copy(utf8Buffer, 0, iPtr, utf8Buffer.Length)

                SPerform(Constants.SCI_SETTEXT, 0, CUInt(CInt(iPtr)))
                ' The buffer is freed only after the call returns, once the editor has taken the
                ' text.
                Marshal.FreeHGlobal(iPtr)
            End If
        End Set
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Runs in both modes; in fallback mode Filter is Nothing and only the base disposal
        ' happens.
        If Filter IsNot Nothing Then
            Application.RemoveMessageFilter(Filter)
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' Adds a sunken client edge to this control's own window. The style is read when the
            ' handle is created, which the constructor forces by passing Me.Handle to
            ' CreateWindowEx.
            cp.ExStyle = cp.ExStyle Or WS_EX_CLIENTEDGE

            Return cp
        End Get
    End Property

#End Region

#Region " Stuff "
    ''' <summary>
    ''' The native child window; WndProc and MessageCallback compare incoming handles with it to
    ''' pick out the editor's messages, and OnResize moves it.
    ''' </summary>
    Private ScintillaHandle As IntPtr
    ''' <summary>
    ''' Obtained once through SlowPerform and passed as the first argument of every SPerform call.
    ''' </summary>
    Private DirectPointer As Integer
    ''' <summary>
    ''' True only after the native window, direct pointer and message filter are all set up. Every
    ''' native call is guarded by it.
    ''' </summary>
    Private Initialized As Boolean
    ''' <summary>
    ''' The filter added in native mode. Dispose removes it, as it holds this control.
    ''' </summary>
    Private Filter As MessageFiler

    'win32 api declarations
    Private Declare Function LoadLibrary Lib "kernel32" (ByVal lpLibFileName As String) As IntPtr
    ''' <summary>
    ''' hWndParent is this control, which makes the editor a child that sends its notifications
    ''' here.
    ''' </summary>
    Private Declare Function CreateWindowEx Lib "user32.dll" (ByVal dwExStyle As UInt32, ByVal lpClassName As String, ByVal lpWindowName As String, ByVal dwStyle As UInt32, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal hWndParent As IntPtr, ByVal hMenu As Integer, ByVal hInstance As IntPtr, ByVal lpParam As String) As IntPtr
    Private Declare Function SendMessage Lib "user32.dll" (ByVal hWnd As Integer, ByVal msg As UInt32, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Integer
    ''' <summary>
    ''' Entry point exported by the library; SPerform calls it directly with DirectPointer instead
    ''' of going through window message dispatch.
    ''' </summary>
    Private Declare Function Perform Lib "scilexer.dll" Alias "Scintilla_DirectFunction" (ByVal directPointer As Integer, ByVal message As UInt32, ByVal wParam As UInt32, ByVal lParam As UInt32) As Integer
    ''' <summary>
    ''' Returns the handle that had focus before, or zero; OnGotFocus uses only whether the result
    ''' is zero.
    ''' </summary>
    Public Declare Function SetFocus Lib "user32.dll" (ByVal hwnd As IntPtr) As IntPtr

    'win32 api constants
    Private Const WS_EX_CLIENTEDGE As Integer = &H200
    ''' <summary>
    ''' Styles for the native child: a visible child window that takes part in tab navigation.
    ''' </summary>
    Private Const WS_CHILD As UInt32 = &H40000000UI
    Private Const WS_TABSTOP As UInt32 = &H10000UI
    Private Const WS_VISIBLE As UInt32 = &H10000000UI

    ''' <summary>
    ''' Sends the message through the window's message handling; used once, to fetch the direct
    ''' pointer that SPerform needs.
    ''' </summary>
    Private Function SlowPerform(ByVal message As UInt32, ByVal wParam As UInt32, ByVal lParam As UInt32) As UInt32
        Return CUInt(SendMessage(CInt(ScintillaHandle), message, CInt(wParam), CInt(lParam)))
    End Function

    ''' <summary>
    ''' Calls the editor directly with DirectPointer, so it works only once the constructor has
    ''' stored that pointer; every caller outside the constructor checks Initialized first.
    ''' </summary>
    Private Function SPerform(ByVal message As UInt32, ByVal wParam As UInt32, ByVal lParam As UInt32) As UInt32
        Return CUInt(Perform(DirectPointer, message, wParam, lParam))
    End Function

#End Region

End Class
End Namespace
