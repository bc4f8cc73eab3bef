namespace BellaLin.Bridgemate3.Client
{
    /// <summary>Names of server variables, used by their names.</summary>
    public enum CommonVariableNames
    {
        WifiNetworkName,
        WifiPSK,
        WifiAuthType,
    }

    /// <summary>ParameterFlags of DeleteBarItemRequest: which one identifying byte follows.</summary>
    public enum DeleteBarItemParameterFlags : byte
    {
        None = 0,
        Id = 1,
        Category = 2,
    }

    /// <summary>ParameterFlags of DeleteBarOrdersRequest: whether the order id list follows.</summary>
    public enum DeleteBarOrdersParameterFlags : byte
    {
        None = 0,
        OrderIds = 1,
    }

    /// <summary>Message kinds the server reports; a registration result byte from B3I_BM3Error up is an error (Error = 64, Busy = 128).</summary>
    public enum MessageTypes : byte
    {
        B3I_BM3Error = 64,
    }
}
