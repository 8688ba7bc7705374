/*
 * Declares types with no executable code: a scratch-field struct, two sbyte and short based
 * enumerations whose maximum is -1, package flag enumerations, small interfaces and delegate
 * signatures. The flag enumeration pairs with the ordinal TPackageFlag enumeration, so each flag's
 * bit is 1 shifted left by the matching ordinal.
 */
namespace Borland.Delphi
{
    using System;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Auto layout lets the runtime reorder these fields, so code must not depend on their order or
    /// marshal this struct to unmanaged memory.
    /// </summary>
    [StructLayout(LayoutKind.Auto)]
    internal struct ValFrame
    {
        
        public int I;
        
        public int Len;
        
        public int K;
        
        public double LDouble;
        
        public string S;
        
        public int Digit;
        
        public double LResult;
    }
    
    [TSubrange]
    [TInt32Subrange(-2147483648, 2147483647, typeof(ByteBool))]
    public enum ByteBool : sbyte
    {
        
        MinValue = 0,
        
        /// <summary>
        /// Minus one sets all eight bits of the sbyte, while MinValue leaves them all clear.
        /// </summary>
        MaxValue = -1,
    }
    
    public interface IFreeNotify
    {
        
        void BeforeFree();
    }
    
    public interface IProxySystemSupport
    {
        
        bool GetMethodAddress([TAliasType(typeof(a))] a AClass, [In] string AName, out global::System.Reflection.MemberInfo ACode);
    }
    
    public interface ITextDeviceFactory
    {
        
        int Open(Text t, ushort Mode);
        
        int Close(Text t);
    }
    
    public enum TPackageFlag : byte
    {
        
        pf_NeverBuild = 0,
        
        pf_DesignOnly = 1,
        
        pf_RunOnly = 2,
        
        pfDuplicateEnable = 3,
    }
    
    [Flags()]
    [Serializable()]
    [TSetElementType(typeof(TPackageFlag))]
    public enum TPackageFlags : byte
    {
        
        /// <summary>
        /// For example pf_RunOnly has ordinal 2 and so bit value 4; combining pf_DesignOnly and
        /// pf_RunOnly gives 2 | 4 = 6.
        /// </summary>
        pf_NeverBuild = 1,
        
        pf_DesignOnly = 2,
        
        pf_RunOnly = 4,
        
        pfDuplicateEnable = 8,
    }
    
    public enum TTextLineBreakStyle : byte
    {
        
        tlbsLF = 0,
        
        tlbsCRLF = 1,
    }
    
    public delegate void TVCLFreeNotify(global::System.Object AInstance);
    
    public delegate string TVCLGetClassName(global::System.Type AType, string ASuggestedName);
    
    public delegate void TVCLInitLocaleOverride();
    
    [TInt32Subrange(-2147483648, 2147483647, typeof(WordBool))]
    [TSubrange]
    public enum WordBool : short
    {
        
        MinValue = 0,
        
        /// <summary>
        /// Minus one sets all sixteen bits of the short, matching the ByteBool pattern.
        /// </summary>
        MaxValue = -1,
    }
    
    public delegate void _FinalizeHandler();
}
