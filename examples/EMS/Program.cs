using System;

// The EMS fragment's example: a licensing call that fails throws EMSException, and its caller
// reads the description and the code from errorDesc and errorCode.
public static class Program
{
    static void CreateProduct(string name)
    {
        if (name.Length == 0)
            throw new EMSException("Product name is empty.", "400");
    }

    public static void Main(string[] args)
    {
        try
        {
            CreateProduct(args.Length > 0 ? args[0] : "");
            Console.WriteLine("Product created.");
        }
        catch (EMSException e)
        {
            Console.WriteLine("errorDesc: " + e.errorDesc);
            Console.WriteLine("errorCode: " + e.errorCode);
        }
    }
}
