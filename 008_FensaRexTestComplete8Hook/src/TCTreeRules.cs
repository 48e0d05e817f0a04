/*
 * Holds rule data for shaping a WPF object tree. Positive rules pair an object type and name with
 * templated-parent types. Negative rules pair an object type with a visual-parent type. TCTreeRule
 * marks one type as included or excluded. Name-based constructors resolve types through
 * WPFServices_Internal.FindType, and TCTreeRule can repeat that lookup later through CheckType.
 */
using System.Windows;
using System.Windows.Controls;

namespace FensaRex.TestComplete8.Hook
{
    //This structures contains logic for building WPF tree:
    // How to know what object should be use as a child of the another object.
    struct TCTreeCorrectionPositiveRule
    {
        public System.Type _objectType;
        public System.Type _templatedParentType;
        public System.Type _highestTemplatedParentType;
        public string _objectName;

        public TCTreeCorrectionPositiveRule(System.Type objectType, System.Type templatedParentType, System.Type highestTemplatedParentType, string objectName)
        {
            _objectType = objectType;
            _templatedParentType = templatedParentType;
            _highestTemplatedParentType = highestTemplatedParentType;
            _objectName = objectName;
        }
    }

    // How to know what current parent object should be excluded from the objects tree
    struct TCTreeCorrectionNegativeRule
    {
        public System.Type _objectType;
        public System.Type _visualParentType;

        public TCTreeCorrectionNegativeRule(System.Type objectType, System.Type visualParentType)
        {
            _objectType = objectType;
            _visualParentType = visualParentType;
        }
    
        public TCTreeCorrectionNegativeRule(string objectTypeName, System.Type visualParentType)
        {
            _objectType = WPFServices_Internal.FindType(objectTypeName); 
            _visualParentType = visualParentType;
        }
    }

    internal struct TCTreeRule
    {
        private System.Type _type;
        /// <summary>
        /// Kept so CheckType can look the type up by name again; it is null when the rule is built
        /// from a Type.
        /// </summary>
        private string _typeName;

        public bool _include;

        public TCTreeRule(System.Type type, bool include)
        {
            _type = type;
            _typeName = null;
            _include = include;
        }
    
        public TCTreeRule(string typeName, bool include)
        {
            _typeName = typeName;
            _type = WPFServices_Internal.FindType(typeName); 
            _include = include;
        }
        public bool IsAppropriateType(System.Type testedType)
        {
            // Matches the rule's type or any subclass, so a rule for Control also matches Button;
            // while _type is null nothing matches.
            return _type != null && (testedType.IsSubclassOf(_type) || (testedType == _type));
        }

        public void CheckType()
        {
            // Only an unresolved rule is looked up again, so an already found type is never
            // replaced.
            if (_type == null)
            {
                _type = WPFServices_Internal.FindType(_typeName);
            }
        }

    }
}
