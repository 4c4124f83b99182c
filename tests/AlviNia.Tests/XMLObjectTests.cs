/*
 * Checks that late-bound creation by the name AlviNia.XML yields an XML instance.
 */
using Microsoft.VisualBasic;
using Xunit;

namespace AlviNia.Tests;

public class XMLObjectTests
{
    [Fact]
    public void LateBoundCallerGetsTheClassByItsName()
    {
        object o = Interaction.CreateObject("AlviNia.XML");
        Assert.IsType<XML>(o);
    }
}
