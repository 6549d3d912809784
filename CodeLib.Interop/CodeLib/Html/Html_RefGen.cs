/*
 * Gives managed code typed access to COM objects from an HTML document: a script element, a table,
 * an image input and a generic DOM node. Casting a COM reference to one of these interfaces asks
 * the object for the interface named by its Guid attribute. Each member then reaches the object
 * through its DispId, so the id, not the member name or its position, decides which member is
 * called. The interfaces only declare members and hold no state. IHTMLDOMNode and
 * DispHTMLScriptElement declare the same node methods with the same ids, so those calls behave the
 * same through either interface.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace CodeLib.Html
{
    // IHTMLElement을 상속 받지 않는 새로운 Interface
    [ComImport, Guid("3050F530-98B5-11CF-BB82-00AA00BDCE0B"), TypeLibType((short)4112), InterfaceType((short)2)]
    public interface DispHTMLScriptElement
    {
        /// <summary>
        /// The members here fall into three groups: general element members, DOM node members that
        /// repeat the ids of IHTMLDOMNode, and six script-specific properties with small positive
        /// ids (src, htmlFor, text, defer, type, charset). With no base interface, a member is only
        /// callable through this view if it is declared here.
        /// </summary>
        [DispId(-2147417611)]
        void setAttribute([In] string strAttributeName, [In] object AttributeValue, [In] int lFlags);
        [DispId(-2147417610)]
        object getAttribute([In] string strAttributeName, [In] int lFlags);
        [DispId(-2147417609)]
        bool removeAttribute([In] string strAttributeName, [In] int lFlags);
        /// <summary>
        /// varargStart is typed object, so any value passed is boxed and sent as a variant; the
        /// object, not this declaration, decides which values it accepts.
        /// </summary>
        [DispId(-2147417093)]
        void scrollIntoView([In] object varargStart);
        /// <summary>
        /// Because this interface does not derive from IHTMLElement, a script element held as
        /// DispHTMLScriptElement must first be cast to IHTMLElement before it can be passed here.
        /// For a COM object that cast queries the object again.
        /// </summary>
        [DispId(-2147417092)]
        bool contains([In] IHTMLElement pChild);
        [DispId(-2147417082)]
        void insertAdjacentHTML([In] string where, [In] string html);
        [DispId(-2147417081)]
        void insertAdjacentText([In] string where, [In] string text);
        [DispId(-2147417079)]
        void click();
        [DispId(-2147417076)]
        string toString();
        [DispId(-2147417072)]
        void setCapture([In] bool containerCapture);
        [DispId(-2147417071)]
        void releaseCapture();
        [DispId(-2147417070)]
        string componentFromPoint([In] int x, [In] int y);
        [DispId(-2147417069)]
        void doScroll([In] object component);
        [DispId(-2147417608)]
        void setExpression([In] string propname, [In] string expression, [In] string language);
        [DispId(-2147417607)]
        object getExpression([In] string propname);
        [DispId(-2147417606)]
        bool removeExpression([In] string propname);
        [DispId(-2147416112)]
        void focus();
        [DispId(-2147416110)]
        void blur();
        /// <summary>
        /// MarshalAs IUnknown sends the argument as a bare COM interface pointer rather than a
        /// variant, so pUnk must be a COM object or something the runtime can expose as one.
        /// </summary>
        [DispId(-2147416095)]
        void addFilter([In, MarshalAs(UnmanagedType.IUnknown)] object pUnk);
        [DispId(-2147416094)]
        void removeFilter([In, MarshalAs(UnmanagedType.IUnknown)] object pUnk);
        /// <summary>
        /// The result is marshaled as IDispatch and typed object, so the caller must cast it to a
        /// matching ComImport interface or use late binding to use it.
        /// </summary>
        [DispId(-2147417056)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createControlRange();
        [DispId(-2147417050)]
        void clearAttributes();
        [DispId(-2147417043)]
        IHTMLElement insertAdjacentElement([In] string where, [In] IHTMLElement insertedElement);
        [DispId(-2147417047)]
        IHTMLElement applyElement([In] IHTMLElement apply, [In] string where);
        [DispId(-2147417042)]
        string getAdjacentText([In] string where);
        [DispId(-2147417041)]
        string replaceAdjacentText([In] string where, [In] string newText);
        /// <summary>
        /// pvarFactory is passed by reference, so the caller must pass a variable, and any value
        /// the object writes back appears in that variable after the call.
        /// </summary>
        [DispId(-2147417032)]
        int addBehavior([In] string bstrUrl, [In] ref object pvarFactory);
        [DispId(-2147417031)]
        bool removeBehavior([In] int cookie);
        [DispId(-2147417027)]
        IHTMLElementCollection getElementsByTagName([In] string v);
        [DispId(-2147417016)]
        void mergeAttributes([In] IHTMLElement mergeThis, [In] ref object pvarFlags);
        [DispId(-2147417011)]
        void setActive();
        /// <summary>
        /// pvarEventObject is also passed by reference, so a variable is needed even when the
        /// caller has no event object to supply.
        /// </summary>
        [DispId(-2147417006)]
        bool FireEvent([In] string bstrEventName, [In] ref object pvarEventObject);
        [DispId(-2147417005)]
        bool dragDrop();
        [DispId(-2147417000)]
        void normalize();
        /// <summary>
        /// From hasChildNodes through appendChild, every id equals the id of the same-named member
        /// in IHTMLDOMNode. A node can therefore be handled through either interface with the same
        /// effect.
        /// </summary>
        [DispId(-2147417064)]
        bool hasChildNodes();
        /// <summary>
        /// refChild is typed object rather than IHTMLDOMNode, so it travels as a variant;
        /// IHTMLDOMNode.insertBefore declares it the same way.
        /// </summary>
        [DispId(-2147417061)]
        IHTMLDOMNode insertBefore([In] IHTMLDOMNode newChild, object refChild);
        [DispId(-2147417060)]
        IHTMLDOMNode removeChild([In] IHTMLDOMNode oldChild);
        [DispId(-2147417059)]
        IHTMLDOMNode replaceChild([In] IHTMLDOMNode newChild, [In] IHTMLDOMNode oldChild);
        [DispId(-2147417051)]
        IHTMLDOMNode cloneNode([In] bool fDeep);
        [DispId(-2147417046)]
        IHTMLDOMNode removeNode([In] bool fDeep);
        [DispId(-2147417044)]
        IHTMLDOMNode swapNode([In] IHTMLDOMNode otherNode);
        [DispId(-2147417045)]
        IHTMLDOMNode replaceNode([In] IHTMLDOMNode replacement);
        [DispId(-2147417039)]
        IHTMLDOMNode appendChild([In] IHTMLDOMNode newChild);
        /// <summary>
        /// The getter and setter share one id, and the object tells a read from a write by the kind
        /// of dispatch call. Changing the id on only one accessor would split them onto different
        /// members.
        /// </summary>
        string accessKey
        {
            [DispId(-2147416107)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147416107)]
            set;
        }

        /// <summary>
        /// Declaring only a getter means no setter exists here, and assigning this property does
        /// not compile. The same holds for every get-only property below.
        /// </summary>
        object all
        {
            [DispId(-2147417074)][return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        object attributes
        {
            [DispId(-2147417062)][return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        object behaviorUrns
        {
            [DispId(-2147417030)][return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        bool canHaveChildren
        {
            [DispId(-2147417040)]
            get;
        }

        bool canHaveHTML
        {
            [DispId(-2147417014)]
            get;
        }

        /// <summary>
        /// charset is one of the script-specific properties, identified by a small positive id
        /// rather than the large negative ids of the shared element members.
        /// </summary>
        string charset
        {
            [DispId(1010)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1010)]
            set;
        }

        object childNodes
        {
            [DispId(-2147417063)][return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        object children
        {
            [DispId(-2147417075)][return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        string className
        {
            [DispId(-2147417111)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147417111)]
            set;
        }

        int clientHeight
        {
            [DispId(-2147416093)]
            get;
        }

        int clientLeft
        {
            [DispId(-2147416090)]
            get;
        }

        int clientTop
        {
            [DispId(-2147416091)]
            get;
        }

        int clientWidth
        {
            [DispId(-2147416092)]
            get;
        }

        string contentEditable
        {
            [DispId(-2147412950)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147412950)]
            set;
        }

        bool defer
        {
            [DispId(1007)]
            get;
            [DispId(1007)]
            set;
        }

        string dir
        {
            [DispId(-2147412995)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147412995)]
            set;
        }

        bool disabled
        {
            [DispId(-2147418036)]
            get;
            [DispId(-2147418036)]
            set;
        }

        object document
        {
            [DispId(-2147417094)][return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        int glyphMode
        {
            [DispId(-2147417004)]
            get;
        }

        bool hideFocus
        {
            [DispId(-2147412949)]
            get;
            [DispId(-2147412949)]
            set;
        }

        string htmlFor
        {
            [DispId(1004)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1004)]
            set;
        }

        string id
        {
            [DispId(-2147417110)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147417110)]
            set;
        }

        bool inflateBlock
        {
            [DispId(-2147417012)]
            get;
            [DispId(-2147417012)]
            set;
        }

        string innerHTML
        {
            [DispId(-2147417086)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147417086)]
            set;
        }

        string innerText
        {
            [DispId(-2147417085)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147417085)]
            set;
        }

        bool isContentEditable
        {
            [DispId(-2147417010)]
            get;
        }

        bool isDisabled
        {
            [DispId(-2147417007)]
            get;
        }

        bool isMultiLine
        {
            [DispId(-2147417015)]
            get;
        }

        bool isTextEdit
        {
            [DispId(-2147417078)]
            get;
        }

        string lang
        {
            [DispId(-2147413103)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147413103)]
            set;
        }

        string language
        {
            [DispId(-2147413012)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147413012)]
            set;
        }

        IHTMLDOMNode lastChild
        {
            [DispId(-2147417035)]
            get;
        }

        IHTMLDOMNode nextSibling
        {
            [DispId(-2147417033)]
            get;
        }

        string nodeName
        {
            [DispId(-2147417038)][return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        int nodeType
        {
            [DispId(-2147417066)]
            get;
        }

        /// <summary>
        /// nodeValue is a variant in both directions, so the runtime type returned depends on the
        /// node, and any value assigned is boxed before it is sent.
        /// </summary>
        object nodeValue
        {
            [DispId(-2147417037)]
            get;
            [DispId(-2147417037)]
            set;
        }

        int offsetHeight
        {
            [DispId(-2147417101)]
            get;
        }

        int offsetLeft
        {
            [DispId(-2147417104)]
            get;
        }

        IHTMLElement offsetParent
        {
            [DispId(-2147417100)]
            get;
        }

        int offsetTop
        {
            [DispId(-2147417103)]
            get;
        }

        int offsetWidth
        {
            [DispId(-2147417102)]
            get;
        }

        string outerHTML
        {
            [DispId(-2147417084)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147417084)]
            set;
        }

        string outerText
        {
            [DispId(-2147417083)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147417083)]
            set;
        }

        object ownerDocument
        {
            [DispId(-2147416999)][return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        IHTMLElement parentElement
        {
            [DispId(-2147418104)]
            get;
        }

        IHTMLDOMNode parentNode
        {
            [DispId(-2147417065)]
            get;
        }

        IHTMLElement parentTextEdit
        {
            [DispId(-2147417080)]
            get;
        }

        IHTMLDOMNode previousSibling
        {
            [DispId(-2147417034)]
            get;
        }

        /// <summary>
        /// readyState and readyStateValue use different ids and return different types (a variant
        /// and an int). Code should keep to whichever form it already compares against.
        /// </summary>
        object readyState
        {
            [DispId(-2147412996)]
            get;
        }

        int readyStateValue
        {
            [DispId(-2147417028)]
            get;
        }

        object recordNumber
        {
            [DispId(-2147417087)]
            get;
        }

        string scopeName
        {
            [DispId(-2147417073)][return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        int scrollHeight
        {
            [DispId(-2147417055)]
            get;
        }

        int scrollLeft
        {
            [DispId(-2147417052)]
            get;
            [DispId(-2147417052)]
            set;
        }

        int scrollTop
        {
            [DispId(-2147417053)]
            get;
            [DispId(-2147417053)]
            set;
        }

        int scrollWidth
        {
            [DispId(-2147417054)]
            get;
        }

        int sourceIndex
        {
            [DispId(-2147417088)]
            get;
        }

        /// <summary>
        /// This src has id 1001, while DispIHTMLInputImage.src uses 2011. The two share a name but
        /// reach different members.
        /// </summary>
        string src
        {
            [DispId(1001)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1001)]
            set;
        }

        /// <summary>
        /// tabIndex is a 16-bit short, so an int must be cast explicitly before it is assigned, and
        /// values outside the short range cannot be stored.
        /// </summary>
        short tabIndex
        {
            [DispId(-2147418097)]
            get;
            [DispId(-2147418097)]
            set;
        }

        string tagName
        {
            [DispId(-2147417108)][return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        string tagUrn
        {
            [DispId(-2147417029)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147417029)]
            set;
        }

        /// <summary>
        /// text uses id 1006 and is separate from innerText (-2147417085), even though both are
        /// string properties on the same element.
        /// </summary>
        string text
        {
            [DispId(1006)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1006)]
            set;
        }

        string title
        {
            [DispId(-2147418043)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147418043)]
            set;
        }

        string type
        {
            [DispId(1009)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1009)]
            set;
        }

        string uniqueID
        {
            [DispId(-2147417057)][return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// uniqueNumber is an int and uniqueID is a string; they are read through different ids.
        /// </summary>
        int uniqueNumber
        {
            [DispId(-2147417058)]
            get;
        }
    }

    // <Table 용 추가 Interface>
    [ComImport, Guid("3050F532-98B5-11CF-BB82-00AA00BDCE0B"), TypeLibType((short)4112), InterfaceType((short)2)]
    public interface DispHTMLTable
    {
        /// <summary>
        /// Only two table members are declared, so a table COM object cast to this interface
        /// exposes just background and cells. Other table members need a different interface or
        /// late binding.
        /// </summary>
        string background
        {
            [DispId(-2147413111)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(-2147413111)]
            set;
        }

        /// <summary>
        /// cells is typed IHTMLElementCollection rather than object, so the runtime casts the
        /// returned dispatch pointer to that interface on return.
        /// </summary>
        IHTMLElementCollection cells
        {
            [DispId(1037)]
            get;
        }
    }

    // InputImage interface 를 새로 작성
    [ComImport, Guid("3050F51D-98B5-11CF-BB82-00AA00BDCE0B"), TypeLibType((short)4112), InterfaceType((short)2)]
    public interface DispIHTMLInputImage
    {
        /// <summary>
        /// Casting an image input element to this interface gives typed access to its src through
        /// id 2011. Other input members are not reachable through this view.
        /// </summary>
        string src
        {
            [DispId(2011)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(2011)]
            set;
        }
    }

    /// <summary>
    /// The node interface is used as the parameter and return type of every tree-editing method
    /// here and in DispHTMLScriptElement. A node returned by one call can be passed straight into
    /// another without a further cast.
    /// </summary>
    [ComImport, Guid("3050F5DA-98B5-11CF-BB82-00AA00BDCE0B"), TypeLibType((short)0x1040), InterfaceType((short)2)]
    public interface IHTMLDOMNode
    {
        [DispId(-2147417064)]
        bool hasChildNodes();
        [DispId(-2147417061)]
        IHTMLDOMNode insertBefore([In] IHTMLDOMNode newChild, [In] object refChild);
        [DispId(-2147417060)]
        IHTMLDOMNode removeChild([In] IHTMLDOMNode oldChild);
        [DispId(-2147417059)]
        IHTMLDOMNode replaceChild([In] IHTMLDOMNode newChild, [In] IHTMLDOMNode oldChild);
        /// <summary>
        /// fDeep is passed through unchanged, and the returned clone is typed as a node, so element
        /// members need a further cast.
        /// </summary>
        [DispId(-2147417051)]
        IHTMLDOMNode cloneNode([In] bool fDeep);
        [DispId(-2147417046)]
        IHTMLDOMNode removeNode([In] bool fDeep);
        [DispId(-2147417044)]
        IHTMLDOMNode swapNode([In] IHTMLDOMNode otherNode);
        [DispId(-2147417045)]
        IHTMLDOMNode replaceNode([In] IHTMLDOMNode replacement);
        [DispId(-2147417039)]
        IHTMLDOMNode appendChild([In] IHTMLDOMNode newChild);
        object attributes
        {
            [DispId(-2147417062)][return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
        object childNodes
        {
            [DispId(-2147417063)][return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
        /// <summary>
        /// firstChild is declared here but not in DispHTMLScriptElement. To reach a script
        /// element's first child, cast the element to this interface.
        /// </summary>
        IHTMLDOMNode firstChild
        {
            [DispId(-2147417036)]
            get;
        }
        IHTMLDOMNode lastChild
        {
            [DispId(-2147417035)]
            get;
        }
        /// <summary>
        /// Each sibling step is a separate COM call. A loop over many nodes crosses into the COM
        /// object once per node and once per property read.
        /// </summary>
        IHTMLDOMNode nextSibling
        {
            [DispId(-2147417033)]
            get;
        }
        string nodeName
        {
            [DispId(-2147417038)][return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        /// <summary>
        /// nodeType is returned as a plain int, and this interface defines no names for its values.
        /// </summary>
        int nodeType
        {
            [DispId(-2147417066)]
            get;
        }
        object nodeValue
        {
            [DispId(-2147417037)]
            get;
            [DispId(-2147417037)]
            set;
        }
        IHTMLDOMNode parentNode
        {
            [DispId(-2147417065)]
            get;
        }
        /// <summary>
        /// previousSibling has the same id as in DispHTMLScriptElement, so it reads the same member
        /// whichever interface the node is held through.
        /// </summary>
        IHTMLDOMNode previousSibling
        {
            [DispId(-2147417034)]
            get;
        }
    }

}
