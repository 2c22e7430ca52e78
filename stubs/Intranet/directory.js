{
  "DomainName": "INTRANET",
  "Groups": [
    { "sAMAccountName": "Staff", "distinguishedName": "CN=Staff,OU=Groups,DC=intranet,DC=local", "objectCategory": "group", "cn": "Staff", "name": "Staff", "memberOf": [] },
    { "sAMAccountName": "Editors", "distinguishedName": "CN=Editors,OU=Groups,DC=intranet,DC=local", "objectCategory": "group", "cn": "Editors", "name": "Editors",
      "memberOf": [ "CN=Staff,OU=Groups,DC=intranet,DC=local" ] }
  ],
  "Users": [
    { "sAMAccountName": "amuster", "distinguishedName": "CN=Anna Muster,OU=Users,DC=intranet,DC=local", "objectCategory": "person", "email": "anna.muster@example.com",
      "giveName": "Anna", "sn": "Muster", "mailNickname": "amuster", "name": "Anna Muster", "memberOf": [ "CN=Editors,OU=Groups,DC=intranet,DC=local" ] },
    { "sAMAccountName": "bbeispiel", "distinguishedName": "CN=Bernd Beispiel,OU=Users,DC=intranet,DC=local", "objectCategory": "person", "email": "bernd.beispiel@example.com",
      "giveName": "Bernd", "sn": "Beispiel", "mailNickname": "bbeispiel", "name": "Bernd Beispiel", "memberOf": [ "CN=Staff,OU=Groups,DC=intranet,DC=local" ] }
  ]
}
