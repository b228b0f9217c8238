/*
 * Carries an error code and description, both settable only from inside the class.
 */
using System;

public class EMSException : Exception
{
    public string errorCode { get; private set; }
    public string errorDesc { get; private set; }
    /// <summary>
    /// Takes the description first and the code second.
    /// </summary>
    public EMSException(string errorDesc, string errorCode)
    {
        this.errorCode = errorCode;
        this.errorDesc = errorDesc;
    }

}
