/*
 * Builds a mail message with a subject and body, adds one recipient address and one file path,
 * opens the message dialog and then waits for a line of console input. Recipient holds an address,
 * an optional display name and a recipient type, and turns itself into the interop recipient
 * descriptor that MapiMailMessage declares.
 */
using System;

namespace BellaLin.Framework.EmailUtilities;

public class TestMapiMessageClass
{

    private static void Main(string[] args)
    {
        var message = new MapiMailMessage("Test Message", "Test Body");
        message.Recipients.Add("recipient@mail.example");
        message.Files.Add(@"C:\del.txt");
        message.ShowDialog();
        // Blocks until Enter is pressed, so the console stays open after the dialog returns.
        Console.ReadLine();
    }
}
// -----------------------------------------------
// Recipient Class
// -----------------------------------------------
// Holds a recipients email address and name
// ("Display Name" in Outlook parlance)
// -----------------------------------------------
public class Recipient
{
    public string Address;
    public string DisplayName;
    /// <summary>
    /// Constructors that take no recipient type leave this default of To in place.
    /// </summary>
    public MapiMailMessage.RecipientType RecipientType = MapiMailMessage.RecipientType.To;

    public Recipient(String address)
    {
        Address = address;
    }

    public Recipient(String address, String displayName)
    {
        Address = address;
        DisplayName = displayName;
    }

    public Recipient(String address, MapiMailMessage.RecipientType recipientType)
    {
        Address = address;
        RecipientType = recipientType;
    }

    public Recipient(String address, String displayName, MapiMailMessage.RecipientType recipientType)
    {
        Address = address;
        DisplayName = displayName;
        RecipientType = recipientType;
    }

    // Generate a structure suitable for Inter-Op
    internal MapiMailMessage.MAPIHelperInterop.MapiRecipDesc GetInteropRepresentation()
    {
        // With no display name the address is written into Name and the Address field stays unset;
        // with a display name both fields are filled.
        var interopRecip = new MapiMailMessage.MAPIHelperInterop.MapiRecipDesc();

        // always prefer the friendly name
        if (DisplayName == null)
            interopRecip.Name = Address;
        else
        {
            interopRecip.Name = DisplayName;
            interopRecip.Address = Address;
        }
        // The enum's integer value is stored directly as the recipient class.
        interopRecip.RecipientClass = (int)RecipientType;
        return interopRecip;
    }

}
