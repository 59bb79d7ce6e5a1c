/*
 * Exposes the static Categories list through an instance property so it can be bound from markup;
 * all instances return that same list object.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Media.Animation;
namespace SelriVo.Runtime.Converters
{
  public class LevelsProvider
  {
    public  static List<String> Categories = new List<string>();
    public List<String> LevelsList
    {
      get
      {
        return Categories;
      }
     }
  }
}
