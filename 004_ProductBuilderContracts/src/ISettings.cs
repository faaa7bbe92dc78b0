/*
 * Read-only mail settings: an on/off switch, host and port, user name and password, and the
 * sender, recipient and copy addresses.
 */
namespace ProductBuilder.Contracts
{
    public interface ISettings
    {
        bool MailEnabled { get; }

        string MailHostName { get; }

        string MailUserName { get; }

        string MailPassWord { get; }

        string MailFrom { get; }

        string MailTo { get; }

        string MailCopyTo { get; }
        
        int MailPort { get; }
    }
}
