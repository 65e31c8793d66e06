    ''' <summary>
    ''' <para>Json: é devolvida como resposta para o metodo "getEncomendaLinhaArtInfo" </para>
    ''' </summary>
Public Class CWLstExpArtInfo
        Inherits CWExpResult

        ''' <summary>
        ''' Documento : List
        ''' </summary>
        Public Lst As Collection

    End Class
