/*
 * Declares the COM dual interface for a mail or news message. Address, subject and body properties
 * are read and written as BSTR strings, and body parts and attachments come back as body-part
 * objects. Send, Post, Forward and the reply methods act on the message, and Forward, PostReply,
 * Reply and ReplyAll each return an IMessage. DataSource connects this type to the IDataSource
 * declaration.
 */
namespace CodeLib.CDO
{
    using CodeLib.ADODB;
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Vtable slots follow declaration order. The eleven methods come before the properties, and
    /// the properties are listed by name rather than by DispId, so a new member can go only where
    /// the server's definition places it.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("CD000020-8B95-11D1-82DB-00C04FB1625D"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FOleAutomation)]
    public interface IMessage
    {
        /// <summary>
        /// The method DispIds run without gaps from 150 (0x96) to 160 (0xa0), written partly in
        /// decimal.
        /// </summary>
        [DispId(150)]
        IBodyPart AddRelatedBodyPart([MarshalAs(UnmanagedType.BStr)] string URL, [MarshalAs(UnmanagedType.BStr)] string Reference, CdoReferenceType ReferenceType, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password);
        [DispId(0x97)]
        IBodyPart AddAttachment([MarshalAs(UnmanagedType.BStr)] string URL, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password);
        [DispId(0x98)]
        void CreateMHTMLBody([MarshalAs(UnmanagedType.BStr)] string URL, CdoMHTMLFlags Flags, [MarshalAs(UnmanagedType.BStr)] string UserName, [MarshalAs(UnmanagedType.BStr)] string Password);
        [DispId(0x99)]
        IMessage Forward();
        [DispId(0x9a)]
        void Post();
        [DispId(0x9b)]
        IMessage PostReply();
        [DispId(0x9c)]
        IMessage Reply();
        [DispId(0x9d)]
        IMessage ReplyAll();
        [DispId(0x9e)]
        void Send();
        [DispId(0x9f)]
        _Stream GetStream();
        /// <summary>
        /// The result is marshaled as IDispatch but typed object, so callers cast it to the
        /// interface named by the string argument.
        /// </summary>
        [DispId(160)][return: MarshalAs(UnmanagedType.IDispatch)]
        object GetInterface([MarshalAs(UnmanagedType.BStr)] string Interface);
        [DispId(0x7d)]
        IBodyParts Attachments { get; }
        /// <summary>
        /// This and the other bool members here marshal as VARIANT_BOOL.
        /// </summary>
        [DispId(0x80)]
        bool AutoGenerateTextBody { [return: MarshalAs(UnmanagedType.VariantBool)] get; [param: MarshalAs(UnmanagedType.VariantBool)] set; }
        [DispId(0x65)]
        string BCC { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x84)]
        IBodyPart BodyPart { get; }
        [DispId(0x67)]
        string CC { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// Configuration and DSNOptions have no MarshalAs, so the interface and enum types use
        /// default COM marshaling.
        /// </summary>
        [DispId(0x7f)]
        IConfiguration Configuration { get; set; }
        [DispId(0x85)]
        IDataSource DataSource { get; }
        [DispId(0x74)]
        CdoDSNOptions DSNOptions { get; set; }
        /// <summary>
        /// EnvelopeFields and Fields are read-only properties that return field collections from
        /// the ADODB library.
        /// </summary>
        [DispId(0x81)]
        CodeLib.ADODB.Fields EnvelopeFields { get; }
        [DispId(0x86)]
        CodeLib.ADODB.Fields Fields { get; }
        [DispId(0x69)]
        string FollowUpTo { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x6a)]
        string From { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x7c)]
        string HTMLBody { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x83)]
        IBodyPart HTMLBodyPart { get; }
        [DispId(0x6b)]
        string Keywords { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x87)]
        bool MDNRequested { [return: MarshalAs(UnmanagedType.VariantBool)] get; [param: MarshalAs(UnmanagedType.VariantBool)] set; }
        [DispId(110)]
        bool MimeFormatted { [return: MarshalAs(UnmanagedType.VariantBool)] get; [param: MarshalAs(UnmanagedType.VariantBool)] set; }
        [DispId(0x6f)]
        string Newsgroups { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x70)]
        string Organization { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// Without MarshalAs, a DateTime is marshaled as an OLE Automation DATE, a double counting
        /// days from the automation epoch. ReceivedTime and SentOn have only getters.
        /// </summary>
        [DispId(0x72)]
        DateTime ReceivedTime { get; }
        [DispId(0x73)]
        string ReplyTo { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x7e)]
        string Sender { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x77)]
        DateTime SentOn { get; }
        [DispId(120)]
        string Subject { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x7b)]
        string TextBody { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(130)]
        IBodyPart TextBodyPart { get; }
        /// <summary>
        /// To, CC and BCC each carry their recipients as one BSTR string.
        /// </summary>
        [DispId(0x79)]
        string To { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
    }
}
