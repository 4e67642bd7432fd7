using System;

namespace ZenleRio.Annotations
{
  /// <summary> Specify what is considered to be used implicitly </summary>
  [Flags]
  public enum ImplicitUseKindFlags
  {
    /// <summary>
    /// The Default value combines Access, Assign and fixed-constructor instantiation, which gives
    /// the value 7.
    /// </summary>
    Default = Access | Assign | InstantiatedWithFixedConstructorSignature,
    /// <summary> Only entity marked with attribute considered used </summary>
    Access = 1,
    /// <summary> Indicates implicit assignment to a member </summary>
    Assign = 2,
    /// <summary> Indicates implicit instantiation of a type with fixed constructor signature.
    /// That means any unused constructor parameters won't be reported as such </summary>
    InstantiatedWithFixedConstructorSignature = 4,
    /// <summary> Indicates implicit instantiation of a type </summary>
    InstantiatedNoFixedConstructorSignature = 8
  }
  
  /// <summary> Specify what is considered to be used implicitly </summary>
  [Flags]
  public enum ImplicitUseTargetFlags
  {
    /// <summary>
    /// Default and Itself share the value 1, so they cannot be told apart at runtime.
    /// </summary>
    Default = 1,
    Itself = 1,
    /// <summary> Members of entity marked with attribute are considered used </summary>
    Members = 2,
    /// <summary> Entity marked with attribute and all its members considered used </summary>
    WithMembers = Itself | Members
  }  
}
