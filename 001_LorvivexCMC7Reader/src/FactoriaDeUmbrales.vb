' Supplies fixed numeric thresholds, as single values and as ordered lists, whose values depend on
' the major version of the GdPicture imaging library. The constructor reads the version once, and
' DetectaVersion classifies it into _eversion. Every property afterwards only branches on that
' stored class. When the version is neither 8.x nor 9.x, construction still succeeds but every
' property throws on its first read. The list properties build a new list on every read, so a
' caller may change what it receives without affecting later reads.
Imports GdPicture9

''' <summary>
''' Nothing changes _version or _eversion after the constructor, so repeated reads return equal
''' values. For each list property both versions give the same number of entries, so code reading by
''' position sees the same count whatever the version.
''' </summary>
Friend Class FactoriaDeUmbrales
    ''' <summary>
    ''' Raw version as reported by the imaging object; only DetectaVersion reads it.
    ''' </summary>
    Private Property _version As Double
    ''' <summary>
    ''' No_Establecida is 0, the enum's default, so _eversion reads as not set until DetectaVersion
    ''' assigns it.
    ''' </summary>
    Private Enum GdViewerVersion
        No_Establecida = 0
        Ocho = 8
        Nueve = 9
    End Enum
    Private Property _eversion As GdViewerVersion

    ''' <summary>
    ''' Gives 50 under version 8 and 98.5 under version 9; integer literals widen to Single. Any
    ''' other class falls past both branches to the throw.
    ''' </summary>
    ReadOnly Property BuscarIzqCaracter() As Single
        Get
            If _eversion = GdViewerVersion.Ocho Then
                Return 50
            ElseIf _eversion = GdViewerVersion.Nueve Then
                Return 98.5
            End If
            Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as BuscarIzqCaracter: 50 or 99.9.
    ''' </summary>
    ReadOnly Property BuscarAnchoCaracter() As Single
        Get
            If _eversion = GdViewerVersion.Ocho Then
                Return 50
            ElseIf _eversion = GdViewerVersion.Nueve Then
                Return 99.9
            End If
            Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
        End Get
    End Property

    ''' <summary>
    ''' Same pattern: 75 or 96.5.
    ''' </summary>
    ReadOnly Property BuscarTopCaracter() As Single
        Get
            If _eversion = GdViewerVersion.Ocho Then
                Return 75
            ElseIf _eversion = GdViewerVersion.Nueve Then
                Return 96.5
            End If
            Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
        End Get
    End Property

    ''' <summary>
    ''' Same pattern: 60 or 99.9.
    ''' </summary>
    ReadOnly Property BuscarAltoCaracter() As Single
        Get
            If _eversion = GdViewerVersion.Ocho Then
                Return 60
            ElseIf _eversion = GdViewerVersion.Nueve Then
                Return 99.9
            End If
            Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
        End Get
    End Property

    ''' <summary>
    ''' Two entries in both versions, in insertion order, so version 9 gives 90 at index 0 and 99 at
    ''' index 1.
    ''' </summary>
    ReadOnly Property UmbralesRecon0() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(50)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(90)
                listaDeUmbrales.Add(99)
            Else
                ' The throw leaves the getter before Return, so listaDeUmbrales is never returned
                ' unassigned.
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales

        End Get
    End Property

    ''' <summary>
    ''' One entry: 50 under version 8, 99 under version 9.
    ''' </summary>
    ReadOnly Property UmbralesRecon1() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(50)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99)
            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales

        End Get
    End Property

    ''' <summary>
    ''' Two equal entries in each version: 50 and 50, or 90 and 90.
    ''' </summary>
    ReadOnly Property UmbralesRecon2() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(50)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(90)
                listaDeUmbrales.Add(90)
            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales

        End Get
    End Property

    ''' <summary>
    ''' Two equal entries in each version: 50 and 50, or 99 and 99.
    ''' </summary>
    ReadOnly Property UmbralesRecon3() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(50)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99)
                listaDeUmbrales.Add(99)
            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' One entry: 50 or 99.
    ''' </summary>
    ReadOnly Property UmbralesRecon4() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(50)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99)
            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' Two entries whose second is lower than the first: 50 then 30, or 99 then 90.
    ''' </summary>
    ReadOnly Property UmbralesRecon5() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(30)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99)
                listaDeUmbrales.Add(90)

            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' Four entries. Version 8 repeats 50, while version 9 gives 99 at indexes 0 to 2 and 90 at
    ''' index 3.
    ''' </summary>
    ReadOnly Property UmbralesRecon6() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(50)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99)
                listaDeUmbrales.Add(99)
                listaDeUmbrales.Add(99)
                listaDeUmbrales.Add(90)

            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' Three equal entries: 75 each, or 99.5 each.
    ''' </summary>
    ReadOnly Property UmbralesRecon7() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(75)
                listaDeUmbrales.Add(75)
                listaDeUmbrales.Add(75)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99.5)
                listaDeUmbrales.Add(99.5)
                listaDeUmbrales.Add(99.5)

            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' Two entries: 50 and 50, or 99 then 90.
    ''' </summary>
    ReadOnly Property UmbralesRecon8() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(50)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99)
                listaDeUmbrales.Add(90)

            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' Two entries that move in opposite directions. Version 8 drops from 50 to 10, while version 9
    ''' rises from 99 to 99.5.
    ''' </summary>
    ReadOnly Property UmbralesRecon9() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(10)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99)
                listaDeUmbrales.Add(99.5)

            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' Two equal entries: 75 each, or 99.8 each.
    ''' </summary>
    ReadOnly Property UmbralesReconS1() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(75)
                listaDeUmbrales.Add(75)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99.8)
                listaDeUmbrales.Add(99.8)

            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' Three entries, with the first higher than the two after it: 75, 10, 10 or 99.8, 75, 75.
    ''' </summary>
    ReadOnly Property UmbralesReconS2() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(75)
                listaDeUmbrales.Add(10)
                listaDeUmbrales.Add(10)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99.8)
                listaDeUmbrales.Add(75)
                listaDeUmbrales.Add(75)

            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' Four entries. Version 8 gives 10, 10, 15, 15, and version 9 gives 90 at every position.
    ''' </summary>
    ReadOnly Property UmbralesReconS3() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(10)
                listaDeUmbrales.Add(10)
                listaDeUmbrales.Add(15)
                listaDeUmbrales.Add(15)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(90)
                listaDeUmbrales.Add(90)
                listaDeUmbrales.Add(90)
                listaDeUmbrales.Add(90)

            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' Both known versions return a new empty list, so Count is 0 and a loop over it runs no
    ''' iterations. An unknown version still throws.
    ''' </summary>
    ReadOnly Property UmbralesReconS4() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)


            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)

            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If

            Return listaDeUmbrales
        End Get
    End Property

    ''' <summary>
    ''' Four entries, with a lower value at index 2: 50, 50, 15, 50 or 99, 99, 75, 99.
    ''' </summary>
    ReadOnly Property UmbralesReconS5() As List(Of Single)
        Get
            Dim listaDeUmbrales As List(Of Single)
            If _eversion = GdViewerVersion.Ocho Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(50)
                listaDeUmbrales.Add(15)
                listaDeUmbrales.Add(50)

            ElseIf _eversion = GdViewerVersion.Nueve Then
                listaDeUmbrales = New List(Of Single)
                listaDeUmbrales.Add(99)
                listaDeUmbrales.Add(99)
                listaDeUmbrales.Add(75)
                listaDeUmbrales.Add(99)

            Else
                Throw New Exception("Versión de GDPicture no establecida en la factoría de umbrales")
            End If
            Return listaDeUmbrales
        End Get
    End Property


    ''' <summary>
    ''' The imaging object is used only to read its version; it is not stored.
    ''' </summary>
    Public Sub New(ByVal GdPictureImaging As GdPictureImaging)
        _version = GdPictureImaging.GetVersion
        DetectaVersion()
    End Sub

    ''' <summary>
    ''' Creates a GdPictureImaging solely to read its version number.
    ''' </summary>
    Public Sub New()
        Me.New(New GdPictureImaging)
    End Sub

    ''' <summary>
    ''' The ranges are half-open: 8.0 up to just under 9 gives Ocho, and 9.0 up to just under 10
    ''' gives Nueve. So 9.5 is Nueve, while 7.9 or 10.0 falls to No_Establecida.
    ''' </summary>
    Private Sub DetectaVersion()
        If _version >= 8 And _version < 9 Then
            _eversion = GdViewerVersion.Ocho
            Exit Sub
        End If

        If _version >= 9 And _version < 10 Then
            _eversion = GdViewerVersion.Nueve
            Exit Sub
        End If

        _eversion = GdViewerVersion.No_Establecida
    End Sub

End Class
