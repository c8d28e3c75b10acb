Imports System.ServiceModel
Imports System.Runtime.Serialization

Namespace wsResults

    ''' <summary>
    ''' Sort order that GetResults and GetResultsPaged apply on the service.
    ''' </summary>
    <DataContract(Name:="ResultSortType", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaDDS")>
    Public Enum ResultSortType As Integer
        ''' <summary>
        ''' Each member is an EnumMember, so the data-contract serializer sends its name, not its
        ''' number; renaming one breaks agreement with the service, while the explicit 0, 1 and 2
        ''' fix the numeric values.
        ''' </summary>
        <EnumMember> OnGunResult = 0
        <EnumMember> OnMatResult = 1
        <EnumMember> OnBib = 2
    End Enum

    ''' <summary>
    ''' The results service's contract, as MyResultWebserviceClient calls it. Each operation has a
    ''' task-based twin that WCF maps onto the same message.
    ''' </summary>
    <ServiceContract(ConfigurationName:="wsResults.IMyResultWebservice")>
    Public Interface IMyResultWebservice
        <OperationContract> Function Ping() As String
        ''' <summary>
        ''' Each Async twin must keep the same parameter list and result type as its partner, or WCF
        ''' no longer pairs them as one operation.
        ''' </summary>
        <OperationContract> Function PingAsync() As Task(Of String)
        ''' <summary>
        ''' Parameter names become the message's element names, so renaming EventID, Distance or the
        ''' others changes what the service receives.
        ''' </summary>
        <OperationContract> Function GetResults(ByVal EventID As Integer, ByVal SortOn As ResultSortType, ByVal Distance As String, ByVal Category As String, ByVal Affiliation As String) As ContestantObject()
        <OperationContract> Function GetResultsAsync(ByVal EventID As Integer, ByVal SortOn As ResultSortType, ByVal Distance As String, ByVal Category As String, ByVal Affiliation As String) As Task(Of ContestantObject())
        ''' <summary>
        ''' Takes only a Region string and returns one mFrontPageResultObject, with no EventID
        ''' involved.
        ''' </summary>
        <OperationContract> Function GetFrontPageData(ByVal Region As String) As mFrontPageResultObject
        <OperationContract> Function GetFrontPageDataAsync(ByVal Region As String) As Task(Of mFrontPageResultObject)
        <OperationContract> Function GetEventMeta(ByVal EventID As Integer) As mEventMeta
        <OperationContract> Function GetEventMetaAsync(ByVal EventID As Integer) As Task(Of mEventMeta)
        ''' <summary>
        ''' Page is passed as text, between SortOn and Distance, and this call adds a Searchfor
        ''' filter to the distance, category and affiliation filters of GetResults.
        ''' </summary>
        <OperationContract> Function GetResultsPaged(ByVal EventID As Integer, ByVal SortOn As ResultSortType, ByVal Page As String, ByVal Distance As String, ByVal Category As String, ByVal Affiliation As String, ByVal Searchfor As String) As PagedResults
        <OperationContract> Function GetResultsPagedAsync(ByVal EventID As Integer, ByVal SortOn As ResultSortType, ByVal Page As String, ByVal Distance As String, ByVal Category As String, ByVal Affiliation As String, ByVal Searchfor As String) As Task(Of PagedResults)
        ''' <summary>
        ''' Returns one ContestantObject for a single bib rather than an array.
        ''' </summary>
        <OperationContract> Function GetResultsBib(ByVal EventID As Integer, ByVal iBib As Integer) As ContestantObject
        <OperationContract> Function GetResultsBibAsync(ByVal EventID As Integer, ByVal iBib As Integer) As Task(Of ContestantObject)
    End Interface
End Namespace
