namespace ZALDETIA.AIN.Ralsavio
{
    /// <summary>
    /// Error codes returned as int by the device helpers; zero is success.
    /// </summary>
    public enum ZALDETIA_ERR_CODES : int
    {
        ERR_SUCCESS = 0
    }
}
