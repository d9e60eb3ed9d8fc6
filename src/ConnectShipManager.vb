''' <summary>
''' Abstract base declaring, without implementing, the operations to initialize, test, ship and
''' print an order's labels, void labels and shut down, so derived classes supply every behavior.
''' </summary>
Public MustInherit Class ConnectShipManager

  ''' <summary>
  ''' Protected so every derived class shares one printer device symbol and label stock name.
  ''' </summary>
  Protected Const SYS_PRINTER_DEVICE_SYMBOL = "Zebra.Zebra110XiIIIPlus"
  Protected Const SYS_PRINTER_STOCK_FRIENDLY_NAME = "THERMAL_LABEL_8"

  Public MustOverride ReadOnly Property IsInitialized() As Boolean
  Public MustOverride Function Initialize() As Boolean
  Public MustOverride Sub Shutdown()
  Public MustOverride Function Test() As Boolean
  Public MustOverride Function ShipAndPrintLabels(ByVal Shipper As String, ByVal Order As DataTypes.OrderDetail, ByRef ErrorList As List(Of String)) As Boolean
  Public MustOverride Function VoidPackageLabels(ByVal SC As String, ByVal MSN As String, ByRef ErrorList As List(Of String)) As Boolean

End Class
