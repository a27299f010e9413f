''' <summary>
''' Holds the Sitio enumeration, which gives each company site or contact channel a fixed integer
''' code.
''' </summary>
Public Class Enumeraciones

    '//EN ESTA ENUMERACION SE MANEJAN LOS DISTINTOS SITIOS DE LA EMPRESA.

    Public Enum Sitio
        AlratorInforma = 1
        NiñosEugenia = 2
        AnalisisClinicos = 3
        DrAlrator = 4
        AlratorInformaRecomiendaNota = 5
        AnalisisClinicosBolsaDeTrabajo = 6
        FarmaciasDeSimilares = 7
        FundacionDrAlrator = 8
        SIMICONDON = 9
        WELVORIO = 10
        FUNDACIONBEST = 11

        ''' <summary>
        ''' Codes are not contiguous. An integer in a gap, such as 12 or 32, converts to an unnamed
        ''' Sitio value rather than failing.
        ''' </summary>
        QUEJAS_AC = 31
        CONVENIOS_AC = 33
        DENUNCIAS_AC = 35


        farmacias_franquicias = 70
        farmacias_ProdProveedores = 71
        farmacias_ProdFarmacias = 72
        farmacias_quejas = 73
        farmacias_sugerencias = 74
        farmacias_otros = 75
        CHILE_FARMACIAS = 101
        MNA = 105

        laboratoriosbest = 200
        convenciones = 300
        farmaciasGuatemala = 600

        simicarreras = 400
        ssdrsimi = 500
    End Enum

End Class
