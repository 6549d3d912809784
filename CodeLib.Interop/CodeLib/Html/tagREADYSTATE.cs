/*
 * Ready-state codes 0 through 4; the numbers are fixed because the enum is a COM type-library
 * type.
 */
namespace CodeLib.Html {
    [System.Runtime.InteropServices.TypeLibTypeAttribute(((short)(0)))]
    public enum tagREADYSTATE {
        
        READYSTATE_UNINITIALIZED = 0,
        
        READYSTATE_LOADING = 1,
        
        READYSTATE_LOADED = 2,
        
        READYSTATE_INTERACTIVE = 3,
        
        READYSTATE_COMPLETE = 4,
    }
}
