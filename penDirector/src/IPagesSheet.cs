namespace penDirector
{
  /// /////////////////////////////////////////////////////////////
  /// Interface IPagesSheet

  public interface IPagesSheet
  {
    /// <summary>
    /// Set selected tab to the specified tab
    /// </summary>
    /// <param name="pageToSelect">Specify page to be selected type=object reference</param>
    void SelectTab(System.Type pageToSelect);

    /// <summary>
    /// When modified the property page sheet set it as modified 
    /// </summary>
    void SetModified();

    /// <summary>
    /// If all pages are not modified, disable the apply button
    /// </summary>
    void SetNotModified();

    /// <summary>
    /// Page hosted by the selected tab. PagesSheet returns null when the selected tab's control is
    /// not an ISheetPage.
    /// </summary>
    ISheetPage SelectedPage { get; }
  }
}
