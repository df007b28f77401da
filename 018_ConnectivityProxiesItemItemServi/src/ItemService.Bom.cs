using System.Diagnostics;
using System.Xml.Serialization;
using System;
using System.Web.Services.Protocols;
using System.Web.Services;
using System.ComponentModel;

namespace Connectivity.Proxies.Item.ItemServiceProxy
{
		using System.Xml.Serialization;
		using System.Web.Services;
		using System.ComponentModel;
		
		
		[System.Diagnostics.DebuggerStepThroughAttribute()]
		[System.ComponentModel.DesignerCategoryAttribute("code")]
		[System.Web.Services.WebServiceBindingAttribute(Name="ItemServiceSoap", Namespace="http://AutodeskDM/Services/ItemService/01/02/2007/")]
		[System.Xml.Serialization.XmlIncludeAttribute(typeof(PropInst[]))]
		[System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")]
		public partial class ItemService : System.Web.Services.Protocols.SoapHttpClientProtocol {
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetLastestItemInRevisionByItem" +
				"Id", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			public Item GetLastestItemInRevisionByItemId(long itemId) {
				object[] results = this.Invoke("GetLastestItemInRevisionByItemId", new object[] {
									itemId});
				return ((Item)(results[0]));
			}
			
			public System.IAsyncResult BeginGetLastestItemInRevisionByItemId(long itemId, System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("GetLastestItemInRevisionByItemId", new object[] {
									itemId}, callback, asyncState);
			}
			
			public Item EndGetLastestItemInRevisionByItemId(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((Item)(results[0]));
			}
			
			public void GetLastestItemInRevisionByItemIdAsync(long itemId) {
				this.GetLastestItemInRevisionByItemIdAsync(itemId, null);
			}
			
			public void GetLastestItemInRevisionByItemIdAsync(long itemId, object userState) {
				if ((this.GetLastestItemInRevisionByItemIdOperationCompleted == null)) {
					this.GetLastestItemInRevisionByItemIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLastestItemInRevisionByItemIdOperationCompleted);
				}
				this.InvokeAsync("GetLastestItemInRevisionByItemId", new object[] {
									itemId}, this.GetLastestItemInRevisionByItemIdOperationCompleted, userState);
			}
			
			private void OnGetLastestItemInRevisionByItemIdOperationCompleted(object arg) {
				if ((this.GetLastestItemInRevisionByItemIdCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.GetLastestItemInRevisionByItemIdCompleted(this, new GetLastestItemInRevisionByItemIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}
			
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetLatestItemsByItemMasterIds" +
				"", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			public Item[] GetLatestItemsByItemMasterIds(long[] itemMasterIds) {
				object[] results = this.Invoke("GetLatestItemsByItemMasterIds", new object[] {
									itemMasterIds});
				return ((Item[])(results[0]));
			}
			
			public System.IAsyncResult BeginGetLatestItemsByItemMasterIds(long[] itemMasterIds, System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("GetLatestItemsByItemMasterIds", new object[] {
									itemMasterIds}, callback, asyncState);
			}
			
			public Item[] EndGetLatestItemsByItemMasterIds(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((Item[])(results[0]));
			}
			
			public void GetLatestItemsByItemMasterIdsAsync(long[] itemMasterIds) {
				this.GetLatestItemsByItemMasterIdsAsync(itemMasterIds, null);
			}
			
			public void GetLatestItemsByItemMasterIdsAsync(long[] itemMasterIds, object userState) {
				if ((this.GetLatestItemsByItemMasterIdsOperationCompleted == null)) {
					this.GetLatestItemsByItemMasterIdsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLatestItemsByItemMasterIdsOperationCompleted);
				}
				this.InvokeAsync("GetLatestItemsByItemMasterIds", new object[] {
									itemMasterIds}, this.GetLatestItemsByItemMasterIdsOperationCompleted, userState);
			}
			
			private void OnGetLatestItemsByItemMasterIdsOperationCompleted(object arg) {
				if ((this.GetLatestItemsByItemMasterIdsCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.GetLatestItemsByItemMasterIdsCompleted(this, new GetLatestItemsByItemMasterIdsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}
			
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllLatestItems", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			public Item[] GetAllLatestItems() {
				object[] results = this.Invoke("GetAllLatestItems", new object[0]);
				return ((Item[])(results[0]));
			}
			
			public System.IAsyncResult BeginGetAllLatestItems(System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("GetAllLatestItems", new object[0], callback, asyncState);
			}
			
			public Item[] EndGetAllLatestItems(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((Item[])(results[0]));
			}
			
			public void GetAllLatestItemsAsync() {
				this.GetAllLatestItemsAsync(null);
			}
			
			public void GetAllLatestItemsAsync(object userState) {
				if ((this.GetAllLatestItemsOperationCompleted == null)) {
					this.GetAllLatestItemsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllLatestItemsOperationCompleted);
				}
				this.InvokeAsync("GetAllLatestItems", new object[0], this.GetAllLatestItemsOperationCompleted, userState);
			}
			
			private void OnGetAllLatestItemsOperationCompleted(object arg) {
				if ((this.GetAllLatestItemsCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.GetAllLatestItemsCompleted(this, new GetAllLatestItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}
			
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemsByItemMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			public Item[] GetItemsByItemMasterId(long itemMasterId) {
				object[] results = this.Invoke("GetItemsByItemMasterId", new object[] {
									itemMasterId});
				return ((Item[])(results[0]));
			}
			
			public System.IAsyncResult BeginGetItemsByItemMasterId(long itemMasterId, System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("GetItemsByItemMasterId", new object[] {
									itemMasterId}, callback, asyncState);
			}
			
			public Item[] EndGetItemsByItemMasterId(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((Item[])(results[0]));
			}
			
			public void GetItemsByItemMasterIdAsync(long itemMasterId) {
				this.GetItemsByItemMasterIdAsync(itemMasterId, null);
			}
			
			public void GetItemsByItemMasterIdAsync(long itemMasterId, object userState) {
				if ((this.GetItemsByItemMasterIdOperationCompleted == null)) {
					this.GetItemsByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemsByItemMasterIdOperationCompleted);
				}
				this.InvokeAsync("GetItemsByItemMasterId", new object[] {
									itemMasterId}, this.GetItemsByItemMasterIdOperationCompleted, userState);
			}
			
			private void OnGetItemsByItemMasterIdOperationCompleted(object arg) {
				if ((this.GetItemsByItemMasterIdCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.GetItemsByItemMasterIdCompleted(this, new GetItemsByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}
			
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetAllBOMStructures", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			public BOMStruct[] GetAllBOMStructures() {
				object[] results = this.Invoke("GetAllBOMStructures", new object[0]);
				return ((BOMStruct[])(results[0]));
			}
			
			public System.IAsyncResult BeginGetAllBOMStructures(System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("GetAllBOMStructures", new object[0], callback, asyncState);
			}
			
			public BOMStruct[] EndGetAllBOMStructures(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((BOMStruct[])(results[0]));
			}
			
			public void GetAllBOMStructuresAsync() {
				this.GetAllBOMStructuresAsync(null);
			}
			
			public void GetAllBOMStructuresAsync(object userState) {
				if ((this.GetAllBOMStructuresOperationCompleted == null)) {
					this.GetAllBOMStructuresOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetAllBOMStructuresOperationCompleted);
				}
				this.InvokeAsync("GetAllBOMStructures", new object[0], this.GetAllBOMStructuresOperationCompleted, userState);
			}
			
			private void OnGetAllBOMStructuresOperationCompleted(object arg) {
				if ((this.GetAllBOMStructuresCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.GetAllBOMStructuresCompleted(this, new GetAllBOMStructuresCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}
			
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/CompareItemBOMs", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			public ItemBOMAndDiff CompareItemBOMs(long primaryItemID, long secondaryItemID, System.DateTime primaryDate, System.DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] propertyDefIDs) {
				object[] results = this.Invoke("CompareItemBOMs", new object[] {
									primaryItemID,
									secondaryItemID,
									primaryDate,
									secondaryDate,
									primaryType,
									secondaryType,
									options,
									propertyDefIDs});
				return ((ItemBOMAndDiff)(results[0]));
			}
			
			public System.IAsyncResult BeginCompareItemBOMs(long primaryItemID, long secondaryItemID, System.DateTime primaryDate, System.DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] propertyDefIDs, System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("CompareItemBOMs", new object[] {
									primaryItemID,
									secondaryItemID,
									primaryDate,
									secondaryDate,
									primaryType,
									secondaryType,
									options,
									propertyDefIDs}, callback, asyncState);
			}
			
			public ItemBOMAndDiff EndCompareItemBOMs(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((ItemBOMAndDiff)(results[0]));
			}
			
			public void CompareItemBOMsAsync(long primaryItemID, long secondaryItemID, System.DateTime primaryDate, System.DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] propertyDefIDs) {
				this.CompareItemBOMsAsync(primaryItemID, secondaryItemID, primaryDate, secondaryDate, primaryType, secondaryType, options, propertyDefIDs, null);
			}
			
			public void CompareItemBOMsAsync(long primaryItemID, long secondaryItemID, System.DateTime primaryDate, System.DateTime secondaryDate, BOMTyp primaryType, BOMTyp secondaryType, BOMViewEditOptions options, long[] propertyDefIDs, object userState) {
				if ((this.CompareItemBOMsOperationCompleted == null)) {
					this.CompareItemBOMsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCompareItemBOMsOperationCompleted);
				}
				this.InvokeAsync("CompareItemBOMs", new object[] {
									primaryItemID,
									secondaryItemID,
									primaryDate,
									secondaryDate,
									primaryType,
									secondaryType,
									options,
									propertyDefIDs}, this.CompareItemBOMsOperationCompleted, userState);
			}
			
			private void OnCompareItemBOMsOperationCompleted(object arg) {
				if ((this.CompareItemBOMsCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.CompareItemBOMsCompleted(this, new CompareItemBOMsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}
			
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetReleasedItemsByItemMasterId", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			public ReleasedItems GetReleasedItemsByItemMasterId(long itemMasterId) {
				object[] results = this.Invoke("GetReleasedItemsByItemMasterId", new object[] {
									itemMasterId});
				return ((ReleasedItems)(results[0]));
			}
			
			public System.IAsyncResult BeginGetReleasedItemsByItemMasterId(long itemMasterId, System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("GetReleasedItemsByItemMasterId", new object[] {
									itemMasterId}, callback, asyncState);
			}
			
			public ReleasedItems EndGetReleasedItemsByItemMasterId(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((ReleasedItems)(results[0]));
			}
			
			public void GetReleasedItemsByItemMasterIdAsync(long itemMasterId) {
				this.GetReleasedItemsByItemMasterIdAsync(itemMasterId, null);
			}
			
			public void GetReleasedItemsByItemMasterIdAsync(long itemMasterId, object userState) {
				if ((this.GetReleasedItemsByItemMasterIdOperationCompleted == null)) {
					this.GetReleasedItemsByItemMasterIdOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetReleasedItemsByItemMasterIdOperationCompleted);
				}
				this.InvokeAsync("GetReleasedItemsByItemMasterId", new object[] {
									itemMasterId}, this.GetReleasedItemsByItemMasterIdOperationCompleted, userState);
			}
			
			private void OnGetReleasedItemsByItemMasterIdOperationCompleted(object arg) {
				if ((this.GetReleasedItemsByItemMasterIdCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.GetReleasedItemsByItemMasterIdCompleted(this, new GetReleasedItemsByItemMasterIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}
			
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/GetItemBOMByDate", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			public ItemBOM GetItemBOMByDate(long itemMasterId, System.DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options) {
				object[] results = this.Invoke("GetItemBOMByDate", new object[] {
									itemMasterId,
									dateOfInterest,
									type,
									options});
				return ((ItemBOM)(results[0]));
			}
			
			public System.IAsyncResult BeginGetItemBOMByDate(long itemMasterId, System.DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options, System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("GetItemBOMByDate", new object[] {
									itemMasterId,
									dateOfInterest,
									type,
									options}, callback, asyncState);
			}
			
			public ItemBOM EndGetItemBOMByDate(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((ItemBOM)(results[0]));
			}
			
			public void GetItemBOMByDateAsync(long itemMasterId, System.DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options) {
				this.GetItemBOMByDateAsync(itemMasterId, dateOfInterest, type, options, null);
			}
			
			public void GetItemBOMByDateAsync(long itemMasterId, System.DateTime dateOfInterest, BOMTyp type, BOMViewEditOptions options, object userState) {
				if ((this.GetItemBOMByDateOperationCompleted == null)) {
					this.GetItemBOMByDateOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetItemBOMByDateOperationCompleted);
				}
				this.InvokeAsync("GetItemBOMByDate", new object[] {
									itemMasterId,
									dateOfInterest,
									type,
									options}, this.GetItemBOMByDateOperationCompleted, userState);
			}
			
			private void OnGetItemBOMByDateOperationCompleted(object arg) {
				if ((this.GetItemBOMByDateCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.GetItemBOMByDateCompleted(this, new GetItemBOMByDateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}
			
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/AddItemBOMAssociations", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			public ItemBOM AddItemBOMAssociations(long parentItemID, long[] childItemIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
				object[] results = this.Invoke("AddItemBOMAssociations", new object[] {
									parentItemID,
									childItemIDs,
									quantities,
									isStatic,
									options});
				return ((ItemBOM)(results[0]));
			}
			
			public System.IAsyncResult BeginAddItemBOMAssociations(long parentItemID, long[] childItemIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options, System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("AddItemBOMAssociations", new object[] {
									parentItemID,
									childItemIDs,
									quantities,
									isStatic,
									options}, callback, asyncState);
			}
			
			public ItemBOM EndAddItemBOMAssociations(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((ItemBOM)(results[0]));
			}
			
			public void AddItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
				this.AddItemBOMAssociationsAsync(parentItemID, childItemIDs, quantities, isStatic, options, null);
			}
			
			public void AddItemBOMAssociationsAsync(long parentItemID, long[] childItemIDs, double[] quantities, bool[] isStatic, BOMViewEditOptions options, object userState) {
				if ((this.AddItemBOMAssociationsOperationCompleted == null)) {
					this.AddItemBOMAssociationsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAddItemBOMAssociationsOperationCompleted);
				}
				this.InvokeAsync("AddItemBOMAssociations", new object[] {
									parentItemID,
									childItemIDs,
									quantities,
									isStatic,
									options}, this.AddItemBOMAssociationsOperationCompleted, userState);
			}
			
			private void OnAddItemBOMAssociationsOperationCompleted(object arg) {
				if ((this.AddItemBOMAssociationsCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.AddItemBOMAssociationsCompleted(this, new AddItemBOMAssociationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}
			
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/UpdateItemBOMAssociations", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			public ItemBOM UpdateItemBOMAssociations(long parentItemId, long[] childItemIds, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
				object[] results = this.Invoke("UpdateItemBOMAssociations", new object[] {
									parentItemId,
									childItemIds,
									quantities,
									isStatic,
									options});
				return ((ItemBOM)(results[0]));
			}
			
			public System.IAsyncResult BeginUpdateItemBOMAssociations(long parentItemId, long[] childItemIds, double[] quantities, bool[] isStatic, BOMViewEditOptions options, System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("UpdateItemBOMAssociations", new object[] {
									parentItemId,
									childItemIds,
									quantities,
									isStatic,
									options}, callback, asyncState);
			}
			
			public ItemBOM EndUpdateItemBOMAssociations(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((ItemBOM)(results[0]));
			}
			
			public void UpdateItemBOMAssociationsAsync(long parentItemId, long[] childItemIds, double[] quantities, bool[] isStatic, BOMViewEditOptions options) {
				this.UpdateItemBOMAssociationsAsync(parentItemId, childItemIds, quantities, isStatic, options, null);
			}
			
			public void UpdateItemBOMAssociationsAsync(long parentItemId, long[] childItemIds, double[] quantities, bool[] isStatic, BOMViewEditOptions options, object userState) {
				if ((this.UpdateItemBOMAssociationsOperationCompleted == null)) {
					this.UpdateItemBOMAssociationsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnUpdateItemBOMAssociationsOperationCompleted);
				}
				this.InvokeAsync("UpdateItemBOMAssociations", new object[] {
									parentItemId,
									childItemIds,
									quantities,
									isStatic,
									options}, this.UpdateItemBOMAssociationsOperationCompleted, userState);
			}
			
			private void OnUpdateItemBOMAssociationsOperationCompleted(object arg) {
				if ((this.UpdateItemBOMAssociationsCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.UpdateItemBOMAssociationsCompleted(this, new UpdateItemBOMAssociationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}
			
			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/ReorderItemBOM", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			public ItemBOM ReorderItemBOM(long parentItemId, long[] childItemIds, BOMViewEditOptions options) {
				object[] results = this.Invoke("ReorderItemBOM", new object[] {
									parentItemId,
									childItemIds,
									options});
				return ((ItemBOM)(results[0]));
			}
			
			public System.IAsyncResult BeginReorderItemBOM(long parentItemId, long[] childItemIds, BOMViewEditOptions options, System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("ReorderItemBOM", new object[] {
									parentItemId,
									childItemIds,
									options}, callback, asyncState);
			}
			
			public ItemBOM EndReorderItemBOM(System.IAsyncResult asyncResult) {
				object[] results = this.EndInvoke(asyncResult);
				return ((ItemBOM)(results[0]));
			}
			
			public void ReorderItemBOMAsync(long parentItemId, long[] childItemIds, BOMViewEditOptions options) {
				this.ReorderItemBOMAsync(parentItemId, childItemIds, options, null);
			}
			
			public void ReorderItemBOMAsync(long parentItemId, long[] childItemIds, BOMViewEditOptions options, object userState) {
				if ((this.ReorderItemBOMOperationCompleted == null)) {
					this.ReorderItemBOMOperationCompleted = new System.Threading.SendOrPostCallback(this.OnReorderItemBOMOperationCompleted);
				}
				this.InvokeAsync("ReorderItemBOM", new object[] {
									parentItemId,
									childItemIds,
									options}, this.ReorderItemBOMOperationCompleted, userState);
			}
			
			private void OnReorderItemBOMOperationCompleted(object arg) {
				if ((this.ReorderItemBOMCompleted != null)) {
					System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
					this.ReorderItemBOMCompleted(this, new ReorderItemBOMCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
				}
			}

			[System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://AutodeskDM/Services/ItemService/01/02/2007/DeleteItemBOMAssociations", RequestNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", ResponseNamespace="http://AutodeskDM/Services/ItemService/01/02/2007/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
			[System.Web.Services.Protocols.SoapHeaderAttribute("SecurityHeaderValue")]
			public ItemBOM DeleteItemBOMAssociations(long parentItemID, long[] childItemIDs, BOMViewEditOptions options) {
				object[] results = this.Invoke("DeleteItemBOMAssociations", new object[] {
									parentItemID,
									childItemIDs,
									options});
				return ((ItemBOM)(results[0]));
			}
			
			public System.IAsyncResult BeginDeleteItemBOMAssociations(long parentItemID, long[] childItemIDs, BOMViewEditOptions options, System.AsyncCallback callback, object asyncState) {
				return this.BeginInvoke("DeleteItemBOMAssociations", new object[] {
									parentItemID,
									childItemIDs,
									options}, callback, asyncState);
			}
		}
}
