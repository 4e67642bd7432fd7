using System;
using System.IO;
using TORVONIXShared;
using TORVONIXShared.DataStructure;
using Xunit;

namespace TORVONIX.Tests
{
    public class SharedTypesTests
    {
        [Fact]
        public void ConversionsReturnTheSharedInstances()
        {
            // by value, by label, by Id
            Assert.Same(LorvaraTORVONIXDesignCode.Eurocode, (LorvaraTORVONIXDesignCode)1);
            Assert.Same(LorvaraTORVONIXMeshLayer.Double, (LorvaraTORVONIXMeshLayer)(int)2.0);
            Assert.Same(LorvaraTORVONIXBarDiameter._12, (LorvaraTORVONIXBarDiameter)12.0);
            Assert.Same(LorvaraTORVONIXConcreteGrade.EC_LC25_28, (LorvaraTORVONIXConcreteGrade)"LC25/28");
            Assert.Same(LorvaraTORVONIXMeshType.A193, (LorvaraTORVONIXMeshType)"A193");
            Assert.Same(LorvaraTORVONIXBuildingCategory.Storage, (LorvaraTORVONIXBuildingCategory)LorvaraTORVONIXBuildingCategory.Storage.Id);
        }

        [Fact]
        public void FireDesignMethodSetIsPickedByDesignCode()
        {
            Assert.Same(LorvaraTORVONIXFireDesignMethod.FireEngineering, LorvaraTORVONIXFireDesignMethod.Convert(1, LorvaraTORVONIXDesignCode.BS5950));
            Assert.Same(LorvaraTORVONIXFireDesignMethod.MeshDeck, LorvaraTORVONIXFireDesignMethod.Convert(1, LorvaraTORVONIXDesignCode.Eurocode));
            Assert.Throws<NotSupportedException>(() => LorvaraTORVONIXFireDesignMethod.Convert(2, LorvaraTORVONIXDesignCode.BS5950));
        }

        [Fact]
        public void UnknownValuesThrowButZeroDosageIsNone()
        {
            Assert.Throws<NotSupportedException>(() => (LorvaraTORVONIXBarDiameter)7.0);
            Assert.Throws<NotSupportedException>(() => (LorvaraTORVONIXConcreteGrade)"C99");
            Assert.Throws<NotSupportedException>(() => (LorvaraTORVONIXBuildingCategory)0);
            Assert.Null((LorvaraTORVONIXFibreDosage)0);
        }

        [Fact]
        public void GetProNameUnwrapsBoxedAndNestedMembers()
        {
            Assert.Equal("Value", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXBarDiameter>(s => s.Value));
            Assert.Equal("Label", LorvaraReflectProUtil.GetProName<LorvaraTORVONIXProfileInstance>(s => s.DesignCode.Label));
        }

        [Fact]
        public void PathCompactPathExShortensToMaxMinusOne()
        {
            string path = @"C:\Users\someone\Documents\TORVONIX Project Data\Level 3 slabs\Building A.cmfx";
            string shortened = LorvaraTORVONIXSharedFun.PathCompactPathEx(path, 40);
            Assert.Equal(39, shortened.Length);
            Assert.StartsWith(@"C:\Users\", shortened);
            Assert.EndsWith(@"...\Building A.cmfx", shortened);
            Assert.Equal("/home/som.../x.cmfx", LorvaraTORVONIXSharedFun.PathCompactPathEx("/home/someone/projects/x.cmfx", 20));
            Assert.Equal("My Fil...", LorvaraTORVONIXSharedFun.PathCompactPathEx("My Filename", 10));
            Assert.Equal(path, LorvaraTORVONIXSharedFun.PathCompactPathEx(path, 200));
        }

        [Fact]
        public void GetResourceStreamMatchesPathIgnoringCase()
        {
            using (var reader = new StreamReader(LorvaraTORVONIXSharedFun.GetResourceStream("TORVONIX.Tests;component/data/sharedtypes.txt")))
                Assert.Equal("shared", reader.ReadToEnd().Trim());
            var ex = Assert.Throws<ApplicationException>(() => LorvaraTORVONIXSharedFun.GetResourceStream("TORVONIX.Tests;component/Data/Missing.xml"));
            Assert.Equal("Missing resource file: TORVONIX.Tests;component/Data/Missing.xml", ex.Message);
        }
    }
}
