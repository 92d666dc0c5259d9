Public Enum EnumBarcode1DFormat

    ''' <summary>
    ''' None is 0, so it is also the value of an unset field and matches no bit test.
    ''' </summary>
    None = 0
    'Industrial 2 of 5 is a binary bar code formatted for data collection applications in manufacturing and industry.
    Industrial2of5 = 1

    'This type is used in Europe and Japan.
    Inverted2of5 = 2

    ''' <summary>
    ''' Each member is a distinct power of two, so formats can be combined with Or and tested with
    ''' And.
    ''' </summary>
    Interleaved2of5 = 4

    'Used for applications such as identifying airline baggage and sorting mail.
    Iata2of5 = 8
    'Code 2 of 5 Matrix
    'The IATA 2 of 5 is identified as Matrix 2 of 5 barcode type.
    Matrix2of5 = 16

    'Code 39 (also known as Alpha39, Code 3 of 9, USD-3, and 3 of 9) is a variable length, discrete, alphanumeric symbology defined in ISO/IEC 16388. Code 39 encodes 43 characters.
    Code39 = 32

    'Allowed but discouraged by the USD standard,[4] the codabar barcode, also known as Codabar, Code-a-bar and other names, is a linear barcode that can be used to encode the digits 0–9, six additional symbols (−, $, :, /, ., +), and four start/stop characters (a, b, c, d). It was developed in 1972 by Pitney Bowes. Since need for numeric-only codes are rare in retail, the symbology was primarily used in libraries, blood banks, and other newer (at the time of creation) applications.
    Codeabar = 64

    'Six octal digits of data are encoded to 12 symbol modules in one row. A start and two spaces frame the data. The two spaces are like the space between the start and stop elements of a. Two lines of four bits, each are similar in some character to a Code 39 line
    BcdMatrix = 128

    'Similar to standard 2 out of 5, but can be self-checked. It is sometimes found in the printing industry.
    DataLogic2of5 = 256

    ''' <summary>
    ''' Values 512, 1024 and 2048 are not assigned, and every member stays a single bit.
    ''' </summary>
    Code128 = 4096
    EAN128 = 8192
    CODE93 = 16384
    EAN13 = 32768
    UPCA = 65536
    EAN8 = 131072
    UPCE = 262144
    ADD5 = 524288
    ADD2 = 1048576
End Enum
