Option Explicit On

Imports IO = System.IO
Imports [OF] = ObjectFactory.Contracts
Imports log4net

 
''' <summary>
''' This class is the base class for all workers
''' This class implements the IServiceWorker interface.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class BaseWorker : Implements IServiceWorker

  ''' <summary>
  ''' Type of worker
  ''' </summary>
  ''' <remarks></remarks>
  Protected _Type As Integer = 0
  ''' <summary>
  ''' Name of worker
  ''' </summary>
  ''' <remarks></remarks>
  Protected _Name As String = String.Empty
  ''' <summary>
  ''' ObjectFactory for initializing other objects
  ''' </summary>
  ''' <remarks></remarks>
  Protected _Factory As [OF].IObjectFactory = Nothing

  ''' <summary>
  ''' Is worker initialized
  ''' </summary>
  ''' <remarks></remarks>
  Protected _IsInit As Boolean = False

  ''' <summary>
  ''' Worker Command line options
  ''' </summary>
  ''' <remarks></remarks>
  Protected _Options As ICmdOptions = Nothing

  ''' <summary>
  ''' Initializes the current instance of IServiceWorker
  ''' call in from Initialize Override
  ''' </summary>
  ''' <param name="Name"></param>
  ''' <param name="Type"></param>
  ''' <param name="Factory"></param>
  ''' <param name="ConfigFile"></param>
  ''' <param name="GlobalSettings"></param>
  Public MustOverride Sub Initialize(ByVal Name As String, _
                                      ByVal Type As Integer, _
                                      ByVal Factory As [OF].IObjectFactory, _
                                      ByVal ConfigFile As IO.FileInfo, _
                                      ByVal GlobalSettings As ISettings) Implements IServiceWorker.Initialize


  ''' <summary>
  ''' Executes the current instance of ISerivceWorker against statet data
  ''' </summary>
  ''' <param name="message"></param>
  ''' <param name="data"></param>
  ''' <remarks>Use this method to DoWork() Against a State Data object</remarks>
  Public MustOverride Sub DoWork(ByVal message As IMessage, ByRef data As String) Implements IServiceWorker.DoWork


  ''' <summary>
  ''' Name of Worker
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property Name() As String Implements IServiceWorker.Name
    Get
      ' Empty until a derived Initialize assigns _Name. The base class never sets _Name, _Type
      ' or _IsInit itself.
      Return _Name
    End Get
  End Property


  ''' <summary>
  ''' Type of Service this worker can process
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property Type() As Integer Implements IServiceWorker.Type
    Get
      Return _Type
    End Get
  End Property

  ''' <summary>
  ''' Provides a value indicating if the Worker was successfully initialized
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property IsInit() As Boolean Implements IServiceWorker.IsInit
    Get
      ' A derived Initialize must set _IsInit to True on success. Otherwise this stays False and
      ' RunAfterInit returns False.
      Return _IsInit
    End Get
  End Property

  ''' <summary>
  ''' Allows the worker to run an action or actions before Init
  ''' Must return true or ahndle any Init Exceptions to allow init to be executed
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function RunBeforeInit(ByVal factory As [OF].IObjectFactory, ByVal configFile As IO.FileInfo, ByVal log As ILog, ByVal cmdOptions As ICmdOptions) As Boolean Implements IServiceWorker.RunBeforeInit
    ' The default performs no action and always returns True.
    Return True
  End Function

  ''' <summary>
  ''' Allows the worker to run an action or actions after successful initialization
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function RunAfterInit() As Boolean Implements IServiceWorker.RunAfterInit
    ' Overrides that call the base get _IsInit, so they report False whenever Initialize did not
    ' complete.
    Return _IsInit 'assume base call returns true if initalized
  End Function
End Class
