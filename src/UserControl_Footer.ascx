<%@ Control Language="vb" AutoEventWireup="false" Inherits="UserControl_Footer" %>
<div style="border-top:1px solid #999999; margin-top:10px; padding:4px; font-size:small;">Inventory</div>
